' Code-behind for the brick window. It switches option controls on and off to match the chosen
' structure, loads and edits saved presets through AppState, and keeps linked numeric boxes within
' limits: shadow width against the corner value, outer radius against inner radius plus stone
' width, and end angle against start angle. Each limit lives in a Class_ValueSetting held in the
' Tag of the box it restricts, and the handlers rewrite it. Writing a box's Text raises that box's
' TextChanged again, so one clamp can set off another, and each such pass must reach a value that
' needs no further change.
Imports System.Windows
Imports System.Windows.Controls
Imports Helpers

Namespace Brick
Partial Public Class Window_Brick
    Inherits Window

    ''' <summary>
    ''' Branches first show the controls for the matched structure. The checks after the branches
    ''' then hide or reset every group that does not match, so each group ends in a known state
    ''' whatever was selected before.
    ''' </summary>
    Friend Sub OnStructureSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CB_Structure.SelectionChanged

        ' Both guards only test the item and its Tag. The name is then read late-bound through
        ' SelectedItem.Structure.Name, so an item without that member fails there, not here.
        If CB_Structure.SelectedItem Is Nothing Then Exit Sub

        If CB_Structure.SelectedItem.Tag Is Nothing Then Exit Sub

        ' This keeps the checkbox state before it is cleared, while it is shown: a hidden box was
        ' cleared by the switch before. Only the Corner and Toko branches bring it back, so for
        ' every other structure the option stays hidden and unchecked.
        If ChB_UseSecCol.Visibility = Visibility.Visible Then AppState.SecStoneMemory.mylastUse2Col = ChB_UseSecCol.IsChecked
        ChB_UseSecCol.Visibility = Visibility.Collapsed
        ChB_UseSecCol.IsChecked = False

        ' Corner and Toko match any name that contains the word, while Arc needs the exact name.
        If InStr(CB_Structure.SelectedItem.Structure.Name, "Corner") > 0 Then

            TB_GH.Visibility = Visibility.Collapsed
            TB_GV.Visibility = Visibility.Collapsed
            Lbl_GH.Visibility = Visibility.Collapsed
            Lbl_GV.Visibility = Visibility.Collapsed
            Lbl_Overlap.Visibility = Visibility.Visible
            Lbl_OverlapX.Visibility = Visibility.Visible
            Lbl_OverlapY.Visibility = Visibility.Visible
            TB_OverlapX.Visibility = Visibility.Visible
            TB_OverlapY.Visibility = Visibility.Visible
            ChB_DrawShad.Visibility = Visibility.Visible
            ChB_UseSecCol.Visibility = Visibility.Visible
            ChB_UseSecCol.IsChecked = AppState.SecStoneMemory.mylastUse2Col
            Lbl_Closure.Visibility = Visibility.Visible
            CB_Closure.Visibility = Visibility.Visible

        ElseIf CB_Structure.SelectedItem.Structure.Name = "Arc" Then

            ' Chb_CenterStone is left out of this list, so the later non-Arc check can only hide
            ' it.
            Pnl_ArcDef.Visibility = Visibility.Visible
            Chb_DrawSide.Visibility = Visibility.Visible
            Chb_DrawSmooth.Visibility = Visibility.Visible
            Chb_noOuterShad.Visibility = Visibility.Visible
            Chb_noInnerShad.Visibility = Visibility.Visible
            Chb_AutoHeight.Visibility = Visibility.Visible
            RB_Brick.Visibility = Visibility.Visible
            RB_Stone.Visibility = Visibility.Visible
            ' The bound option is offered only when the brick style is chosen at the moment of
            ' switching.
            If RB_Brick.IsChecked Then Chb_ArcBound.Visibility = Visibility.Visible
            Chb_Wedge.Visibility = Visibility.Visible
            CB_ArcType.Visibility = Visibility.Visible
            Lbl_ArcType.Visibility = Visibility.Visible

            ' A blank arc type becomes the first entry, and only that entry also brings up the
            ' preset list.
            If CB_ArcType.SelectedIndex = -1 Then CB_ArcType.SelectedIndex = 0
            If CB_ArcType.SelectedIndex = 0 Then CB_Arc_Preset.Visibility = Visibility.Visible

            Lbl_Closure.Visibility = Visibility.Collapsed
            CB_Closure.Visibility = Visibility.Collapsed

        ElseIf InStr(CB_Structure.SelectedItem.Structure.Name, "Toko") > 0 Then

            ChB_HeightVar.Visibility = Visibility.Visible
            ChB_UseLastHV.Visibility = Visibility.Visible
            ChB_DoubleRow.Visibility = Visibility.Visible
            ChB_EvenDist.Visibility = Visibility.Visible
            ChB_UseSecCol.Visibility = Visibility.Visible
            ChB_UseSecCol.IsChecked = AppState.SecStoneMemory.mylastUse2Col

            ' Aussen and Innen variants of Toko leave the closure box in whatever state it had,
            ' and the check below then hides it.
            If InStr(CB_Structure.SelectedItem.Structure.Name, "Aussen") = 0 And InStr(CB_Structure.SelectedItem.Structure.Name, "Innen") = 0 Then

                Lbl_Closure.Visibility = Visibility.Visible
                CB_Closure.Visibility = Visibility.Visible

            End If

        End If

        ' This check runs after the branches, so it overrides them. A name holding both Corner and
        ' Innen, for example, ends with the closure controls hidden even though the Corner branch
        ' showed them.
        If InStr(CB_Structure.SelectedItem.Structure.Name, "Aussen") > 0 Or InStr(CB_Structure.SelectedItem.Structure.Name, "Innen") > 0 Then

            Lbl_Closure.Visibility = Visibility.Collapsed
            CB_Closure.Visibility = Visibility.Collapsed

        End If

        If InStr(CB_Structure.SelectedItem.Structure.Name, "Corner") = 0 Then

            TB_GH.Visibility = Visibility.Visible
            TB_GV.Visibility = Visibility.Visible
            Lbl_GH.Visibility = Visibility.Visible
            Lbl_GV.Visibility = Visibility.Visible
            Lbl_Overlap.Visibility = Visibility.Collapsed
            Lbl_OverlapX.Visibility = Visibility.Collapsed
            Lbl_OverlapY.Visibility = Visibility.Collapsed
            ' Resetting the overlap to 0 means a hidden overlap box never carries its last value
            ' into a non-Corner structure.
            TB_OverlapX.Text = 0
            TB_OverlapX.Visibility = Visibility.Collapsed
            TB_OverlapY.Text = 0
            TB_OverlapY.Visibility = Visibility.Collapsed
            ChB_DrawShad.Visibility = Visibility.Collapsed

        End If

        ' Toko options shown by the branch above are hidden here for every other name.
        If InStr(CB_Structure.SelectedItem.Structure.Name, "Toko") = 0 Then

            ChB_HeightVar.Visibility = Visibility.Collapsed
            ChB_UseLastHV.Visibility = Visibility.Collapsed
            ChB_DoubleRow.Visibility = Visibility.Collapsed
            ChB_EvenDist.Visibility = Visibility.Collapsed

        End If

        If CB_Structure.SelectedItem.Structure.Name <> "Arc" Then

            Chb_CenterStone.Visibility = Visibility.Collapsed
            Pnl_ArcDef.Visibility = Visibility.Collapsed
            CB_Arc_Preset.Visibility = Visibility.Collapsed
            Chb_ArcBound.Visibility = Visibility.Collapsed
            Chb_DrawSide.Visibility = Visibility.Collapsed
            Chb_DrawSmooth.Visibility = Visibility.Collapsed
            Chb_noOuterShad.Visibility = Visibility.Collapsed
            Chb_noInnerShad.Visibility = Visibility.Collapsed
            Chb_AutoHeight.Visibility = Visibility.Collapsed
            RB_Brick.Visibility = Visibility.Collapsed
            RB_Stone.Visibility = Visibility.Collapsed
            Chb_Wedge.Visibility = Visibility.Collapsed
            CB_ArcType.Visibility = Visibility.Collapsed
            Lbl_ArcType.Visibility = Visibility.Collapsed

        End If

    End Sub

    Private Sub OnSaveSettingClick(sender As Object, e As RoutedEventArgs) Handles Btn_SaveSetting.Click

        AppState.SaveSetting()

    End Sub

    ''' <summary>
    ''' A double click on CB_Setting starts editing a preset name: the box becomes editable and the
    ''' save and cancel buttons show. SaveSetting and OnCancelSettingClick end it.
    ''' </summary>
    Private Sub OnSettingDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles CB_Setting.MouseDoubleClick

        AppState.IsEditingSetting = True
        Btn_Cancel.Visibility = Visibility.Visible
        Btn_SaveSetting.Visibility = Visibility.Visible
        CB_Setting.IsEditable = True

    End Sub

    Private Sub OnSettingSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CB_Setting.SelectionChanged

        If CB_Setting.SelectedIndex = -1 Then Exit Sub

        ' During the first open, selection changes are not turned into setting loads.
        If Not AppState.FirstOpen Then AppState.LoadSetting(CB_Setting.SelectedItem, False)

    End Sub

    ''' <summary>
    ''' The shadow width may be at most twice the corner value. For example, corner 5 gives a
    ''' maximum of 10, and a shadow width of 12 is rewritten as 10 in the box's format. A corner of
    ''' 0 or less stores -1 as the maximum.
    ''' </summary>
    Private Sub OnCornerTextChanged(sender As Object, e As TextChangedEventArgs) Handles TB_Corner.TextChanged

        If AppState.MainWindow Is Nothing Then Exit Sub
        If TB_ShadWidth.Tag Is Nothing Then Exit Sub

        Dim ValueSetting As Class_ValueSetting = TB_ShadWidth.Tag

        AppState.RestrictText(sender)

        ' Text is compared with a number through late-bound conversion, so the comparison is
        ' numeric.
        If TB_Corner.Text > 0 Then
            ValueSetting.MaxVal = 2 * TB_Corner.Text
            If TB_ShadWidth.Text > ValueSetting.MaxVal Then TB_ShadWidth.Text = Format(ValueSetting.MaxVal, ValueSetting.Format)
        Else
            ValueSetting.MaxVal = -1
        End If

    End Sub

    ''' <summary>
    ''' The outer radius must be at least the inner radius plus the stone width. For example, inner
    ''' 20 and width 8 set the minimum to 28, and an outer radius of 25 becomes 28. The limit
    ''' changes only when both inputs are above zero.
    ''' </summary>
    Private Sub OnInnerRadiusTextChanged(sender As Object, e As TextChangedEventArgs) Handles TB_InnerRad.TextChanged

        If AppState.MainWindow Is Nothing Then Exit Sub
        If TB_OuterRad.Tag Is Nothing Then Exit Sub

        ' Writing the minimum into a box without a number (empty, or pasted text) raises
        ' TextChanged again, and that second pass goes through the clamping below.
        If Not IsNumeric(sender.Text) Then sender.Text = sender.tag.minval

        Dim ValueSetting As Class_ValueSetting = TB_OuterRad.Tag

        If TB_InnerRad.Text > 0 And CInt(TB_SWidth.Text) > 0 Then

            ValueSetting.MinVal = TB_InnerRad.Text + CInt(TB_SWidth.Text)
            Try
                ' If the outer text cannot be converted, the catch overwrites it with the minimum.
                If CInt(TB_OuterRad.Text) < ValueSetting.MinVal Then TB_OuterRad.Text = Format(ValueSetting.MinVal, ValueSetting.Format)
            Catch
                TB_OuterRad.Text = Format(ValueSetting.MinVal, ValueSetting.Format)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Raised again by the inner-radius handler when it writes the outer box, so the minimum is
    ''' checked a second time. A rewritten outer value raises this handler once more and then
    ''' passes.
    ''' </summary>
    Private Sub OnOuterRadiusMinClamp(sender As Object, e As TextChangedEventArgs) Handles TB_OuterRad.TextChanged

        If AppState.MainWindow Is Nothing Then Exit Sub
        If TB_OuterRad.Tag Is Nothing Then Exit Sub

        If Not IsNumeric(sender.Text) Then sender.Text = sender.tag.minval

        Dim ValueSetting As Class_ValueSetting = TB_OuterRad.Tag

        If CInt(TB_OuterRad.Text) < ValueSetting.MinVal Then TB_OuterRad.Text = Format(ValueSetting.MinVal, ValueSetting.Format)

    End Sub

    ''' <summary>
    ''' The end box's minimum is the smallest span allowed between the two angles. For example, with
    ''' a span of 10, start 100 and end 105 make the end 110. Start 355 makes the start 345 and the
    ''' end 360, because start plus span would pass 360.
    ''' </summary>
    Private Sub TB_StartAngle_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TB_StartAngle.TextChanged

        If AppState.MainWindow Is Nothing Then Exit Sub
        If TB_EndAngle.Tag Is Nothing Then Exit Sub

        ' Only an empty box is replaced here. Any other unreadable text ends in the silent catch
        ' and leaves both boxes as they are.
        If sender.Text = "" Then sender.Text = sender.tag.minval

        Dim ValueSetting As Class_ValueSetting = TB_EndAngle.Tag
        Dim MyStartAngle As Int16
        Dim MyEndAngle As Int16
        Try

            MyStartAngle = CInt(TB_StartAngle.Text)
            MyEndAngle = CInt(TB_EndAngle.Text)

            If MyStartAngle + ValueSetting.MinVal > MyEndAngle Then
                If (MyStartAngle + ValueSetting.MinVal > 360) Then
                    TB_StartAngle.Text = Format(360 - ValueSetting.MinVal, ValueSetting.Format)
                    TB_EndAngle.Text = 360
                Else
                    TB_EndAngle.Text = Format(MyStartAngle + ValueSetting.MinVal, ValueSetting.Format)
                End If
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box, not on each keystroke, so the end angle can be typed freely.
    ''' With a span of 10, end 50 and start 45 make the start 40. End 5 leads to start 0 and end 10.
    ''' </summary>
    Private Sub TB_EndAngle_LostFocus(sender As Object, e As RoutedEventArgs) Handles TB_EndAngle.LostFocus

        If AppState.MainWindow Is Nothing Then Exit Sub
        If TB_EndAngle.Tag Is Nothing Then Exit Sub

        Dim ValueSetting As Class_ValueSetting = TB_EndAngle.Tag
        Dim MyStartAngle As Int16
        Dim MyEndAngle As Int16
        Try

            MyStartAngle = CInt(TB_StartAngle.Text)
            MyEndAngle = CInt(TB_EndAngle.Text)

            If MyEndAngle - ValueSetting.MinVal < MyStartAngle Then
                If (MyEndAngle - ValueSetting.MinVal < 0) Then
                    TB_StartAngle.Text = 0
                    TB_EndAngle.Text = Format(ValueSetting.MinVal, ValueSetting.Format)
                Else
                    ' The new start raises the start handler, but start plus span now equals the
                    ' end, so it changes nothing.
                    TB_StartAngle.Text = Format(MyEndAngle - ValueSetting.MinVal, ValueSetting.Format)
                End If
            End If

        Catch
        End Try
    End Sub

End Class
End Namespace
