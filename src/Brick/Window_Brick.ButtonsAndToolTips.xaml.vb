' Connects the brick window's controls to the shared state in AppState. Most handlers pass
' ToolTipOpening events unchanged to AppState.OnToolTipOpening, so all tooltip handling is done in
' one place. The click handlers open the register, info, export and import windows, and add or
' remove entries in AppState.Pictures. After each change they update Lbl_TexCount, call
' AppState.SetIndex and re-select a cell in Pnl_TexStack through AppState.SelectedCell. Adding a
' picture needs AppState.PictureChanged to be set elsewhere and then clears it, so the same
' unchanged picture cannot be added twice in a row.
Imports System.IO.Packaging
Imports Ionic.Zip

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Resources
Imports Helpers

Namespace Brick
Partial Public Class Window_Brick
    Inherits Window

    ''' <summary>
    ''' Each RelayToolTipEvent handler is attached to one control by its Handles clause and only
    ''' forwards sender and arguments. Any change to tooltip content or timing belongs in
    ''' AppState.OnToolTipOpening, not here.
    ''' </summary>
    Private Sub RelayToolTipEvent01(sender As Object, e As ToolTipEventArgs) Handles ChB_EdgeTL.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent02(sender As Object, e As ToolTipEventArgs) Handles ChB_EdgeTR.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent03(sender As Object, e As ToolTipEventArgs) Handles ChB_EdgeBL.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent04(sender As Object, e As ToolTipEventArgs) Handles ChB_EdgeBR.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent05(sender As Object, e As ToolTipEventArgs) Handles ChB_UseBorderStone.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent06(sender As Object, e As ToolTipEventArgs) Handles ChB_SecStone.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent07(sender As Object, e As ToolTipEventArgs) Handles ChB_SecRow.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent08(sender As Object, e As ToolTipEventArgs) Handles CB_ArcType.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent09(sender As Object, e As ToolTipEventArgs) Handles Sld_Occur.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent10(sender As Object, e As ToolTipEventArgs) Handles RB_Brick.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent11(sender As Object, e As ToolTipEventArgs) Handles RB_Stone.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent12(sender As Object, e As ToolTipEventArgs) Handles Chb_ArcBound.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent13(sender As Object, e As ToolTipEventArgs) Handles CB_Arc_Preset.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent14(sender As Object, e As ToolTipEventArgs) Handles TB_Pitch.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent15(sender As Object, e As ToolTipEventArgs) Handles TB_Span.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent16(sender As Object, e As ToolTipEventArgs) Handles TB_InnerRad.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent17(sender As Object, e As ToolTipEventArgs) Handles TB_OuterRad.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent18(sender As Object, e As ToolTipEventArgs) Handles TB_StartAngle.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent19(sender As Object, e As ToolTipEventArgs) Handles TB_EndAngle.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent20(sender As Object, e As ToolTipEventArgs) Handles Chb_DrawSide.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent21(sender As Object, e As ToolTipEventArgs) Handles Chb_DrawSmooth.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent22(sender As Object, e As ToolTipEventArgs) Handles Chb_noInnerShad.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent23(sender As Object, e As ToolTipEventArgs) Handles Chb_noOuterShad.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent24(sender As Object, e As ToolTipEventArgs) Handles Chb_AutoHeight.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent25(sender As Object, e As ToolTipEventArgs) Handles Chb_Wedge.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent26(sender As Object, e As ToolTipEventArgs) Handles Chb_CenterStone.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent27(sender As Object, e As ToolTipEventArgs) Handles CB_Setting.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent28(sender As Object, e As ToolTipEventArgs) Handles Btn_GrooveClear.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent29(sender As Object, e As ToolTipEventArgs) Handles Btn_TexCol2Clear.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent30(sender As Object, e As ToolTipEventArgs) Handles Btn_TexCol3Clear.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent31(sender As Object, e As ToolTipEventArgs)
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent32(sender As Object, e As ToolTipEventArgs) Handles Btn_Clip.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ''' <summary>
    ''' Keeps at most one register window in AppState.RegisterWindow. While it exists, a click only
    ''' brings it to the front. When AppState.SecStoneMemory.myinf1 is empty, the dialog opens
    ''' unchanged. Otherwise it is first filled from that value.
    ''' </summary>
    Private Sub ShowRegisterDialog(sender As Object, e As RoutedEventArgs) Handles Btn_Register.Click
        If AppState.RegisterWindow Is Nothing Then
            AppState.RegisterWindow = New Register()
            If AppState.SecStoneMemory.myinf1 = "" Then
                AppState.RegisterWindow.ShowDialog()
            Else
                ' Puts the stored value into the key box and enables both accept buttons, so the
                ' user does not need to type it again.
                AppState.RegisterWindow.TB_IKey.Text = AppState.SecStoneMemory.myinf1
                AppState.RegisterWindow.Btn_LAccept.IsEnabled = True
                AppState.RegisterWindow.Btn_Reg.IsEnabled = True
                ' Locks the choice to the first radio button by checking it and disabling both, so
                ' the user cannot switch to the second option.
                AppState.RegisterWindow.RadioButton1.IsEnabled = False
                AppState.RegisterWindow.RadioButton1.IsChecked = True
                AppState.RegisterWindow.RadioButton2.IsEnabled = False
                AppState.RegisterWindow.RadioButton2.IsChecked = False
                ' ShowDialog is modal, so this handler waits here until the register window
                ' closes.
                AppState.RegisterWindow.ShowDialog()
            End If
        Else
            AppState.RegisterWindow.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Opens the info window without blocking, using Show and not ShowDialog. Later clicks only
    ''' activate the instance stored in AppState.InfoWindow.
    ''' </summary>
    Private Sub ShowInfoWindow(sender As Object, e As RoutedEventArgs) Handles Btn_Info.Click
        If AppState.InfoWindow Is Nothing Then
            AppState.InfoWindow = New Window_Info()
            AppState.InfoWindow.Show()
        Else
            AppState.InfoWindow.Activate()
        End If
    End Sub

    Private Sub RelayToolTipEvent33(sender As Object, e As ToolTipEventArgs) Handles Btn_Info.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent34(sender As Object, e As ToolTipEventArgs) Handles Btn_Register.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ''' <summary>
    ''' Saves the current result, AppState.TargetBitmap, as a new Picture. It also records the four
    ''' textures, the texture size, the scale, the row heights and the full setting, so that the
    ''' picture can be reloaded later.
    ''' </summary>
    Private Sub AddCurrentPicture(sender As Object, e As RoutedEventArgs) Handles Btn_Add.Click
        ' Nothing is added unless the picture has changed since the last add and a rendered bitmap
        ' exists.
        If AppState.PictureChanged = False Then Exit Sub
        If AppState.TargetBitmap Is Nothing Then Exit Sub

        Dim NewPic As New Picture(AppState.TargetBitmap)
        NewPic.Tex1 = AppState.Texture1
        NewPic.Tex2 = AppState.Texture2
        NewPic.Tex3 = AppState.Texture3
        NewPic.Tex4 = AppState.Texture4
        NewPic.TexSize = AppState.TextureSize
        NewPic.Scale = AppState._Scale
        ' AddRange copies the values into a new list, so later edits to AppState.DefaultVariations
        ' do not change this picture. When DefaultVariations is Nothing, RowHeights keeps whatever
        ' value the Picture constructor gave it.
        If AppState.DefaultVariations IsNot Nothing Then
            NewPic.RowHeights = New List(Of Double)
            NewPic.RowHeights.AddRange(AppState.DefaultVariations)
        End If
        NewPic.Setting = AppState.FillSetting(Nothing)
        ' HeightVariations refers to the same list object as RowHeights, so both see the same row
        ' heights.
        NewPic.Setting.HeightVariations = NewPic.RowHeights

        AppState.Pictures.Add(NewPic)
        Lbl_TexCount.Content = AppState.Pictures.Count
        AppState.SetIndex()
        ' After SetIndex, the first cell of the stack panel becomes the selection and is outlined
        ' in gold.
        AppState.SelectedCell = Pnl_TexStack.Children(0)
        AppState.SelectedCell.BorderBrush = New SolidColorBrush(Colors.Gold)

        ' Opens the stack expander automatically only for the first picture, when the panel has
        ' exactly one child and auto-stack is checked.
        If ChB_AutoStack.IsChecked = True And Pnl_TexStack.Children.Count = 1 And Exp_Stack.IsExpanded = False Then
            Exp_Stack.IsExpanded = True
        End If

        ' Clearing the flag blocks a repeat add until something marks the picture as changed
        ' again.
        AppState.PictureChanged = False
    End Sub
    ''' <summary>
    ''' Removes the picture at the index stored in the Tag of the Image inside the selected cell. It
    ''' then selects a neighbouring cell.
    ''' </summary>
    Private Sub RemoveSelectedPicture(sender As Object, e As RoutedEventArgs) Handles Btn_Remove.Click
        If AppState.SelectedCell Is Nothing Then Exit Sub
        Dim sp As Image = AppState.SelectedCell.Child
        Dim id = CShort(sp.Tag)

        AppState.Pictures.RemoveAt(id)
        Lbl_TexCount.Content = AppState.Pictures.Count
        AppState.SetIndex()
        AppState.SelectedCell = Nothing
        ' Tries the cell that now holds the same index, which is the picture that followed the
        ' removed one. If that index is past the end, the catch steps back one. Example: with
        ' three pictures, removing index 2 leaves children 0 and 1, so Children(2) throws and
        ' index 1 is selected. Removing index 0 from a list of one picture leaves the selection as
        ' Nothing.
        Try
            AppState.SelectedCell = Pnl_TexStack.Children(id)
        Catch ex As Exception
            If id > 0 Then
                id = CShort(id - 1)
                AppState.SelectedCell = Pnl_TexStack.Children(id)
            End If
        End Try

        If AppState.SelectedCell IsNot Nothing Then
            AppState.SelectedCell.BorderBrush = New SolidColorBrush(Colors.Gold)
            ' Calls the image selection handler directly, so the newly selected picture loads as
            ' if it had been clicked.
            AppState.SelectedImage(AppState.SelectedCell.Child, Nothing)
        End If
    End Sub

    Private Sub LoadBaseSetsOnChecked(sender As Object, e As RoutedEventArgs) Handles Chb_LoadBaseSets.Checked
        ' Checked and Unchecked both reload the base set, but not while AppState.SettingLoading is set.
        ' That stops setting the box during loading from starting another load.
        If AppState.SettingLoading Then Exit Sub
        ' Also returns early when the check box field is not yet assigned, which can happen if the
        ' event fires while the window is still being built.
        If Chb_LoadBaseSets Is Nothing Then Exit Sub
        AppState.LoadBaseSet()
    End Sub
    Private Sub RelayToolTipEvent35(sender As Object, e As ToolTipEventArgs) Handles Chb_LoadBaseSets.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    ''' <summary>
    ''' Same as the Checked handler: unchecking also reloads the base set, with the same guards.
    ''' </summary>
    Private Sub LoadBaseSetsOnUnchecked(sender As Object, e As RoutedEventArgs) Handles Chb_LoadBaseSets.Unchecked
        If AppState.SettingLoading Then Exit Sub
        If Chb_LoadBaseSets Is Nothing Then Exit Sub
        AppState.LoadBaseSet()
    End Sub

    Private Sub RelayToolTipEvent36(sender As Object, e As ToolTipEventArgs) Handles Btn_ToggleHelp.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent37(sender As Object, e As ToolTipEventArgs) Handles Btn_Save.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent38(sender As Object, e As ToolTipEventArgs) Handles Btn_Add.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent39(sender As Object, e As ToolTipEventArgs) Handles Btn_Remove.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent40(sender As Object, e As ToolTipEventArgs) Handles ChB_AutoStack.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub RelayToolTipEvent41(sender As Object, e As ToolTipEventArgs) Handles ChB_UseLastHV.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ''' <summary>
    ''' Needs both a rendered bitmap and a selected cell. The picture is looked up through the cell
    ''' image's Tag, which is used as an index into AppState.Pictures.
    ''' </summary>
    Private Sub ShowExportSettings(sender As Object, e As RoutedEventArgs) Handles Btn_ExportSetting.Click
        If AppState.TargetBitmap Is Nothing Then Exit Sub
        If AppState.SelectedCell Is Nothing Then Exit Sub
        Dim sp As Image = AppState.SelectedCell.Child
        Dim SelectedPic As Picture = AppState.Pictures(CInt(sp.Tag))
        If SelectedPic Is Nothing Then Exit Sub

        ' Loads the selected picture's setting before the export window is built, so the main
        ' image and texture sources passed to it belong to that picture.
        LoadSelectedPictureSetting(Nothing, Nothing)

        AppState.SetExportSetting = New Window_SettingExport(SelectedPic, AppState.MainImage, AppState.TextureImage, AppState.Texture2Source, AppState.Texture3Source)
        ' The export window is created again on each click and shown modally.
        AppState.SetExportSetting.ShowDialog()
    End Sub

    Private Sub RelayToolTipEvent42(sender As Object, e As ToolTipEventArgs) Handles Btn_ExportSetting.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ''' <summary>
    ''' Opens a new modal import window on each click, passing AppState.FileTemplate and an empty
    ''' second argument.
    ''' </summary>
    Private Sub ShowImportSettings(sender As Object, e As RoutedEventArgs) Handles Btn_ImportSetting.Click
        AppState.SetImport = New Window_SettingImport(AppState.FileTemplate, "")
        AppState.SetImport.ShowDialog()
    End Sub

End Class
End Namespace
