' Event handlers for the options panel of the brick window. They keep dependent controls enabled
' or visible to match checkboxes, radio buttons and combo boxes, check text input, and fill the
' arc fields from a chosen preset. The gap and stone-size boxes update StoneStepWidth and
' StoneStepHeight as they change, and OnArcPresetChanged reads those two values, so the size boxes
' need numbers in them before a span preset gives sensible results. The illumination slider sets
' LightAngle and rotates its indicator. Tooltips, mouse wheel and key filtering are passed on to
' shared routines such as AppState.OnToolTipOpening and GeneralPreviewKeyDown.
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Controls

Imports Helpers
Imports ResourceStrings

Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

    ''' <summary>
    ''' The preset item's text is split on spaces into fields. The first field picks the mode: 0
    ''' fills span and pitch, and 1 fills the start and end angles. The next two fields hold that
    ''' mode's numbers. If a step fails, for example with fewer than three fields or non-numeric
    ''' text, the empty Catch swallows the error and the boxes keep whatever was written up to that
    ''' point.
    ''' </summary>
    Private Sub OnArcPresetChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CB_Arc_Preset.SelectionChanged
        ' Nothing happens while AppState.MainWindow is Nothing. A cleared selection (index -1) is
        ' ignored as well.
        If AppState.MainWindow Is Nothing Then Exit Sub
        If CB_Arc_Preset.SelectedIndex = -1 Then Exit Sub

        Try
            Dim parts As String() = Split(CB_Arc_Preset.SelectedItem.ToString, " ")
            ' parts(0) is a string compared with numeric cases, so VB converts it to a number. A
            ' value such as 2 matches neither case and changes nothing, and non-numeric text
            ' throws into the Catch.
            Select Case parts(0)
                Case 0
                    RB_Span.IsChecked = True
                    TB_Pitch.Text = 5
                    ' The third field is converted to a whole Short, so the multiplier is rounded.
                    ' The conversion uses banker's rounding, so 2.5 becomes 2.
                    Dim tmp As Short = CDbl(parts(2))
                    ' Worked example: for item "0 3 2" with StoneStepWidth 26, the span is
                    ' Round(26 * 3 - 0.6) = Round(77.4) = 77.
                    TB_Span.Text = Math.Round(StoneStepWidth * CDbl(parts(1)) - 0.6)
                    ' StoneStepHeight was last set to TB_SHeight plus TB_GH, so subtracting TB_GH
                    ' gives TB_SHeight as it was then. With a height of 6 and a multiplier of 2,
                    ' the pitch is 12.
                    TB_Pitch.Text = Math.Round((StoneStepHeight - CInt(TB_GH.Text)) * tmp)
                Case 1
                    RB_Radius.IsChecked = True
                    ' Angle mode copies the two fields as text without checking them here.
                    ' TB_EndAngle's TextChanged check still runs on the new value.
                    TB_StartAngle.Text = parts(1)
                    TB_EndAngle.Text = parts(2)
                    ' If the index was not already 0, this raises CB_ArcType.SelectionChanged.
                    ' UpdateArcTypeLabels then runs and may change the radio buttons again, unless
                    ' SettingLoading is set.
                    CB_ArcType.SelectedIndex = 0
            End Select
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Leaves setting-edit mode. It clears the chosen setting, hides the Cancel and Save buttons,
    ''' and makes the combo box text non-editable again.
    ''' </summary>
    Private Sub OnCancelSettingClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn_Cancel.Click
        CB_Setting.SelectedIndex = -1
        IsEditingSetting = False
        Btn_Cancel.Visibility = Visibility.Collapsed
        Btn_SaveSetting.Visibility = Visibility.Collapsed
        CB_Setting.IsEditable = False
    End Sub

    ''' <summary>
    ''' A double click returns the slider to 225. OnIlluminationValueChanged turns that into a
    ''' LightAngle of 180 and a 45° rotation of the indicator.
    ''' </summary>
    Private Sub ResetIlluminationSlider(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Sld_Ilum.MouseDoubleClick  'Reset slider
        Sld_Ilum.Value = 225
    End Sub

    ''' <summary>
    ''' This and the other tooltip relays only pass the event to the shared tooltip helper.
    ''' </summary>
    Private Sub ShowToolTipRelay01(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Sld_Ilum.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ''' <summary>
    ''' The handler is skipped while AppState.MainWindow is Nothing, so LightAngle and the label
    ''' only follow the slider once that is set.
    ''' </summary>
    Private Sub OnIlluminationValueChanged(ByVal o As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles Sld_Ilum.ValueChanged
        If AppState.MainWindow Is Nothing Then Exit Sub
        Dim myRotate As New RotateTransform(Sld_Ilum.Value - 180)
        ' LightAngle is 405 minus the slider value, folded back once if it is above 360. For
        ' example, 225 gives 180, and 0 gives 405, which folds to 45. CShort rounds a fractional
        ' slider value.
        LightAngle = CShort(360 - Sld_Ilum.Value + 45)
        If LightAngle > 360 Then LightAngle -= 360
        Lbl_Ilum.Content = Sld_Ilum.Value & "°"
        TBl_Ilum.RenderTransform = myRotate
    End Sub


    ''' <summary>
    ''' HeightVar controls DoubleRow and UseLastHV. EvenDist is enabled only if DoubleRow is already
    ''' checked; a Nothing check state counts as unchecked.
    ''' </summary>
    Private Sub OnHeightVarChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChB_HeightVar.Checked
        ChB_DoubleRow.IsEnabled = True
        ChB_UseLastHV.IsEnabled = True
        If ChB_DoubleRow.IsChecked Then
            ChB_EvenDist.IsEnabled = True
        End If
    End Sub

    Private Sub ShowToolTipRelay02(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles ChB_HeightVar.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub OnHeightVarUnchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChB_HeightVar.Unchecked
        ' Unchecking disables all three dependent boxes but leaves their check states alone, so
        ' rechecking HeightVar brings them back as they were.
        ChB_DoubleRow.IsEnabled = False
        ChB_UseLastHV.IsEnabled = False
        ChB_EvenDist.IsEnabled = False
    End Sub

    Private Sub OnDoubleRowChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChB_DoubleRow.Checked
        ' EvenDist follows DoubleRow. When HeightVar is unchecked, DoubleRow itself is disabled,
        ' so the user cannot reach this path.
        ChB_EvenDist.IsEnabled = True
    End Sub

    Private Sub ShowToolTipRelay03(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles ChB_DoubleRow.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub OnDoubleRowUnchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChB_DoubleRow.Unchecked
        ChB_EvenDist.IsEnabled = False
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause and is attached elsewhere. In WPF, Key.Enter and
    ''' Key.Return are the same enum value, so both tests match the same key. If Start already has
    ''' focus, nothing happens here.
    ''' </summary>
    Private Sub OnEnterKeyStartGuard(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Or e.Key = Key.Return Then
            ' Start takes the focus first, as a click does, so the box left runs its LostFocus check.
            If Not Btn_Start.IsFocused Then
                Btn_Start.Focus()
                ' The click handler is called with Nothing for both sender and event args, so
                ' Btn_Start_Click must not depend on them.
                Btn_Start_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' HelpWin is kept between clicks, and an existing window is brought to the front. If Activate
    ''' throws, for example because that window was closed, a new window replaces it.
    ''' </summary>
    Private Sub ShowOrActivateHelpWindow(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_ToggleHelp.Click
        If HelpWin IsNot Nothing Then
            Try
                HelpWin.Activate()
            Catch ex As Exception
                HelpWin = New HelpWindow
                HelpWin.Show()
            End Try
        Else
            HelpWin = New HelpWindow
            HelpWin.Show()
        End If
    End Sub


    ''' <summary>
    ''' Skipped while SettingLoading is set, so a setting being loaded keeps its own radio and label
    ''' choices. The selected item's Content is compared, through late binding, with StringTable
    ''' entry 17138. A match shows the arc layout with span, angles and presets; any other type
    ''' shows the pole layout and forces radius mode.
    ''' </summary>
    Friend Sub UpdateArcTypeLabels(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CB_ArcType.SelectionChanged
        If SettingLoading Then Exit Sub
        If CB_ArcType.SelectedItem IsNot Nothing Then
            If CB_ArcType.SelectedItem.Content = StringTable.GetString(17138) Then
                Lbl_Radius.Content = "Arc Radius (Outside)"
                RB_Span.Visibility = Visibility.Visible
                Pnl_Angle.Visibility = Visibility.Visible
                Lbl_Radius.Width = 50
                Lbl_InnerRad.Width = 65
                Lbl_OuterRad.Width = 85
                RB_Span.IsChecked = True
                CB_Arc_Preset.Visibility = Visibility.Visible
            Else
                Lbl_Radius.Content = "Pole Diameter"
                RB_Span.Visibility = Visibility.Collapsed
                Pnl_Angle.Visibility = Visibility.Collapsed
                Lbl_Radius.Width = 73
                Lbl_InnerRad.Width = 65
                Lbl_OuterRad.Width = 68
                RB_Radius.IsChecked = True
                CB_Arc_Preset.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub


    ''' <summary>
    ''' DrawSmooth can only be used while DrawSide is checked. Its own check state is not changed.
    ''' </summary>
    Private Sub EnableDrawSmoothBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Chb_DrawSide.Checked
        Chb_DrawSmooth.IsEnabled = True
    End Sub

    Private Sub DisableDrawSmoothBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Chb_DrawSide.Unchecked
        Chb_DrawSmooth.IsEnabled = False
    End Sub

    ''' <summary>
    ''' ChB_UseBorderStone and Pnl_2Col appear only while UseSecCol is checked. Collapsed removes
    ''' them from the layout rather than just hiding them.
    ''' </summary>
    Private Sub ShowBorderStoneOptions(sender As Object, e As RoutedEventArgs) Handles ChB_UseSecCol.Checked
        ChB_UseBorderStone.Visibility = Visibility.Visible
        Pnl_2Col.Visibility = Visibility.Visible
    End Sub

    Private Sub ShowToolTipRelay04(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles ChB_UseSecCol.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub HideBorderStoneOptions(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChB_UseSecCol.Unchecked
        ChB_UseBorderStone.Visibility = Visibility.Collapsed
        Pnl_2Col.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Both count boxes share GeneralMouseWheel, which receives the box that was scrolled as
    ''' sender.
    ''' </summary>
    Private Sub OnTextBoxMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles TB_SCnt.MouseWheel
        Call GeneralMouseWheel(sender, e)
    End Sub

    Private Sub OnTextBoxMouseWheelRCnt(sender As Object, e As MouseWheelEventArgs) Handles TB_RCnt.MouseWheel
        Call GeneralMouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' Random and SecStone exclude each other. The SecStone state is saved to SecStoneMemory before
    ''' it is cleared, and OnRandomUnchecked restores it; clearing it first would lose the saved
    ''' value. Sld_Occur is enabled only while Random is checked.
    ''' </summary>
    Private Sub OnRandomChecked(sender As Object, e As RoutedEventArgs) Handles ChB_Random.Checked
        SecStoneMemory.mylastModStone = ChB_SecStone.IsChecked
        ChB_SecStone.IsChecked = False
        ChB_SecStone.IsEnabled = False
        Sld_Occur.IsEnabled = True
    End Sub

    Private Sub ShowToolTipRelay05(sender As Object, e As ToolTipEventArgs) Handles ChB_Random.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub OnRandomUnchecked(sender As Object, e As RoutedEventArgs) Handles ChB_Random.Unchecked
        ChB_SecStone.IsChecked = SecStoneMemory.mylastModStone
        ChB_SecStone.IsEnabled = True
        Sld_Occur.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Only the Checked events of the two radio buttons are handled. Chb_ArcBound is shown for
    ''' RB_Brick and hidden for RB_Stone.
    ''' </summary>
    Private Sub ShowArcBoundBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RB_Brick.Checked
        Chb_ArcBound.Visibility = Visibility.Visible
    End Sub

    Private Sub HideArcBoundBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RB_Stone.Checked
        Chb_ArcBound.Visibility = Visibility.Collapsed
    End Sub


    ''' <summary>
    ''' The overlap boxes and TB_ShadWidth share StringTable entry 1030 as RestrictText's argument,
    ''' and the count and gap boxes share entry 11660. Each of these checks runs on every text
    ''' change.
    ''' </summary>
    Private Sub ValidateNumericTextBox01(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_OverlapX.TextChanged
        RestrictText(sender, StringTable.GetString(1030))
    End Sub

    Private Sub ValidateNumericTextBox02(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_OverlapY.TextChanged
        RestrictText(sender, StringTable.GetString(1030))
    End Sub


    ''' <summary>
    ''' RestrictText runs before the recomputation. The null check covers TextChanged firing while
    ''' the window is still being built and TB_SHeight does not exist yet. After that, both boxes
    ''' must hold numeric text, or CDbl throws.
    ''' </summary>
    Private Sub OnGHTextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_GH.TextChanged
        RestrictText(sender, StringTable.GetString(11660))
        If TB_SHeight IsNot Nothing Then
            StoneStepHeight = CDbl(TB_SHeight.Text) + CDbl(TB_GH.Text)
        End If
    End Sub
    ''' <summary>
    ''' StoneStepWidth is a quarter of TB_SWidth after removing three TB_GV gaps, plus one TB_GV.
    ''' For example, a width of 100 and a gap of 4 give (100 - 12) / 4 + 4 = 26, the value used in
    ''' the preset example above.
    ''' </summary>
    Private Sub OnGVTextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_GV.TextChanged
        RestrictText(sender, StringTable.GetString(11660))
        If TB_SWidth IsNot Nothing Then
            StoneStepWidth = (CDbl(TB_SWidth.Text) - 3 * CDbl(TB_GV.Text)) / 4 + CDbl(TB_GV.Text)
        End If
    End Sub

    Private Sub ValidateNumericTextBox03(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_EndAngle.TextChanged
        RestrictText(sender, StringTable.GetString(17200))
    End Sub

    ''' <summary>
    ''' These two boxes are checked on LostFocus rather than on each change. OnEnterKeyStartGuard
    ''' moves focus to Start before starting, so this check runs first.
    ''' </summary>
    Private Sub OnTextBoxLostFocusValidate01(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TB_TW.LostFocus
        RestrictText(sender, StringTable.GetString(17210))
    End Sub
    Private Sub OnTextBoxLostFocusValidate02(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TB_TH.LostFocus
        RestrictText(sender, StringTable.GetString(17210))
    End Sub

    Private Sub ValidateNumericTextBox04(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_ShadWidth.TextChanged
        RestrictText(sender, StringTable.GetString(1030))
    End Sub

    Private Sub OnPreviewKeyFilter01(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TB_SCnt.PreviewKeyDown
        ' A True result from GeneralPreviewKeyDown marks the key as handled, so the box never
        ' receives it. The key is passed to it by its enum name.
        e.Handled = GeneralPreviewKeyDown(sender, HotkeyScope.LostFocus, e.Key.ToString)
    End Sub

    Private Sub ValidateNumericTextBox05(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_SCnt.TextChanged
        RestrictText(sender, StringTable.GetString(11660))
    End Sub

    Private Sub OnPreviewKeyFilter02(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TB_RCnt.PreviewKeyDown
        e.Handled = GeneralPreviewKeyDown(sender, HotkeyScope.LostFocus, e.Key.ToString)
    End Sub

    Private Sub ValidateNumericTextBox06(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TB_RCnt.TextChanged
        RestrictText(sender, StringTable.GetString(11660))
    End Sub

    ''' <summary>
    ''' The Call keyword in relays 06 to 22 has no effect, so these relays behave exactly like
    ''' relays 01 to 05.
    ''' </summary>
    Private Sub ShowToolTipRelay06(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles CB_Structure.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay07(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_TW.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay08(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_TH.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay09(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_ShadWidth.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay10(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Sld_LightAlpha.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay11(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Sld_ShadAlpha.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay12(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_SWidth.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay13(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_SHeight.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay14(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_GH.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay15(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_GV.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay16(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles RB_Rounding.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay17(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles RB_Fase.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay18(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_Corner.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay19(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles ChB_EvenDist.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay20(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles ChB_DrawShad.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay21(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_OverlapX.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub
    Private Sub ShowToolTipRelay22(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles TB_OverlapY.ToolTipOpening
        Call AppState.OnToolTipOpening(sender, e)
    End Sub

End Class
End Namespace
