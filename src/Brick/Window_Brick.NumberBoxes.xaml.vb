' Connects the brick window's numeric text boxes to shared AppState handlers: mouse-wheel
' stepping, key-down filtering under one of two hotkey scopes, and key-up forwarding. A few
' handlers also keep fields consistent with each other. Pitch and span are adjusted so that span
' stays at least twice the pitch. The outer radius is derived from the inner radius plus the stone
' width, and the stone step height and width are recomputed when their inputs change. Two radio
' buttons pass the main window's edge image and a local image to AppState.SwapImages.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Helpers

Namespace Brick
Partial Public Class Window_Brick
    Inherits Window

#Region "Control Events"

#Region "Text Boxes"

    ''' <summary>
    ''' Each plain wheel relay hands the box to AppState.GeneralMouseWheel, which changes its value.
    ''' Only the pitch and span relays add a follow-up rule.
    ''' </summary>
    Private Sub RelayWheelToTextBox1(sender As Object, e As MouseWheelEventArgs) Handles TB_TH.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox2(sender As Object, e As MouseWheelEventArgs) Handles TB_SWidth.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox3(sender As Object, e As MouseWheelEventArgs) Handles TB_SHeight.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox4(sender As Object, e As MouseWheelEventArgs) Handles TB_ShadWidth.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox5(sender As Object, e As MouseWheelEventArgs) Handles TB_GH.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox6(sender As Object, e As MouseWheelEventArgs) Handles TB_GV.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox7(sender As Object, e As MouseWheelEventArgs) Handles TB_Corner.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox8(sender As Object, e As MouseWheelEventArgs) Handles TB_OverlapX.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox9(sender As Object, e As MouseWheelEventArgs) Handles TB_OverlapY.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' Runs after the wheel has changed the pitch: if the pitch now exceeds half the span, the span
    ''' is raised to twice the pitch. For example, pitch 30 with span 50 gives 30 &gt; 25, so the
    ''' span becomes 60. Both boxes must hold numbers, because the conversions throw on other text.
    ''' </summary>
    Private Sub ClampSpanToTwicePitch(sender As Object, e As MouseWheelEventArgs) Handles TB_Pitch.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
        If CInt(TB_Pitch.Text) > 0.5 * CDbl(TB_Span.Text) Then TB_Span.Text = CStr(CInt(CDbl(TB_Pitch.Text) * 2))
    End Sub

    ''' <summary>
    ''' Mirror rule for the span wheel: if the span falls below twice the pitch, the pitch becomes
    ''' the span halved minus 0.5, rounded. VB "/" divides as Double and Math.Round rounds halves to
    ''' even. So span 51 gives 25, span 50 gives 24.5 and then 24, and span 52 gives 25.5 and then
    ''' 26.
    ''' </summary>
    Private Sub ClampPitchToHalfSpan(sender As Object, e As MouseWheelEventArgs) Handles TB_Span.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
        If CInt(TB_Span.Text) < 2 * CInt(TB_Pitch.Text) Then TB_Pitch.Text = CStr(Math.Round(CInt(TB_Span.Text) / 2 - 0.5))
    End Sub

    Private Sub RelayWheelToTextBox10(sender As Object, e As MouseWheelEventArgs) Handles TB_InnerRad.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' On double-click, fills the outer radius with inner radius plus stone width. For example, 100
    ''' + 40 gives 140, formatted with the Format of the setting object held in the box's Tag.
    ''' Nothing happens when the width is empty or no setting is attached.
    ''' </summary>
    Private Sub RefreshOuterRadiusText(sender As Object, e As MouseButtonEventArgs) Handles TB_OuterRad.MouseDoubleClick
        If TB_SWidth.Text = "" Then Exit Sub
        If TB_OuterRad.Tag Is Nothing Then Exit Sub
        ' attempt to totalise the outside
        TB_OuterRad.Text = Format(CInt(TB_InnerRad.Text) + CInt(TB_SWidth.Text), TB_OuterRad.Tag.Format)
    End Sub

    Private Sub RelayWheelToTextBox11(sender As Object, e As MouseWheelEventArgs) Handles TB_OuterRad.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox12(sender As Object, e As MouseWheelEventArgs) Handles TB_StartAngle.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    Private Sub RelayWheelToTextBox13(sender As Object, e As MouseWheelEventArgs) Handles TB_EndAngle.MouseWheel
        AppState.GeneralMouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' GeneralPreviewKeyDown's result becomes e.Handled, so a True result stops the key before the
    ''' TextBox sees it. Shadow width and corner use HotkeyScope.Limit; every other box here uses
    ''' HotkeyScope.InLimit.
    ''' </summary>
    Private Sub ApplyKeyFilterZero1(sender As Object, e As KeyEventArgs) Handles TB_ShadWidth.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.Limit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne1(sender As Object, e As KeyEventArgs) Handles TB_GH.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne2(sender As Object, e As KeyEventArgs) Handles TB_GV.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterZero2(sender As Object, e As KeyEventArgs) Handles TB_Corner.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.Limit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne3(sender As Object, e As KeyEventArgs) Handles TB_SWidth.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne4(sender As Object, e As KeyEventArgs) Handles TB_SHeight.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne5(sender As Object, e As KeyEventArgs) Handles TB_TH.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne6(sender As Object, e As KeyEventArgs) Handles TB_TW.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne7(sender As Object, e As KeyEventArgs) Handles TB_OverlapX.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne8(sender As Object, e As KeyEventArgs) Handles TB_OverlapY.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne9(sender As Object, e As KeyEventArgs) Handles TB_Pitch.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne10(sender As Object, e As KeyEventArgs) Handles TB_Span.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne11(sender As Object, e As KeyEventArgs) Handles TB_InnerRad.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne12(sender As Object, e As KeyEventArgs) Handles TB_OuterRad.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne13(sender As Object, e As KeyEventArgs) Handles TB_StartAngle.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub ApplyKeyFilterOne14(sender As Object, e As KeyEventArgs) Handles TB_EndAngle.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    ''' <summary>
    ''' Key-up events are passed to AppState.GeneralPreviewKeyUp as the key's name, with no Handled
    ''' result.
    ''' </summary>
    Private Sub ForwardKeyToTextBox1(sender As Object, e As KeyEventArgs) Handles TB_ShadWidth.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox2(sender As Object, e As KeyEventArgs) Handles TB_GH.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox3(sender As Object, e As KeyEventArgs) Handles TB_GV.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox4(sender As Object, e As KeyEventArgs) Handles TB_Corner.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox5(sender As Object, e As KeyEventArgs) Handles TB_SWidth.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox6(sender As Object, e As KeyEventArgs) Handles TB_SHeight.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox7(sender As Object, e As KeyEventArgs) Handles TB_TH.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox8(sender As Object, e As KeyEventArgs) Handles TB_TW.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox9(sender As Object, e As KeyEventArgs) Handles TB_OverlapX.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox10(sender As Object, e As KeyEventArgs) Handles TB_OverlapY.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox11(sender As Object, e As KeyEventArgs) Handles TB_Pitch.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox12(sender As Object, e As KeyEventArgs) Handles TB_Span.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox13(sender As Object, e As KeyEventArgs) Handles TB_InnerRad.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox14(sender As Object, e As KeyEventArgs) Handles TB_OuterRad.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub ForwardKeyToTextBox15(sender As Object, e As KeyEventArgs) Handles TB_StartAngle.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    ''' <summary>
    ''' The three count boxes are wired here only for key-up. They get no wheel or key-down handler
    ''' in this file.
    ''' </summary>
    Private Sub ForwardKeyToTextBox16(sender As Object, e As KeyEventArgs) Handles TB_EndAngle.PreviewKeyUp, TB_SCnt.PreviewKeyUp, TB_RCnt.PreviewKeyUp, TB_2CRCnt.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    ''' <summary>
    ''' Runs the general calculation first, then RestrictText, then stores the step height as stone
    ''' height plus horizontal gap: height 50 with gap 10 gives 60. TextChanged can fire while the
    ''' window's XAML is still loading, before TB_GH exists, hence the check.
    ''' </summary>
    Private Sub RecalculateTotalHeight(sender As Object, e As TextChangedEventArgs) Handles TB_SHeight.TextChanged
        AppState.Calculate_General()
        AppState.RestrictText(sender)
        If TB_GH IsNot Nothing Then AppState.StoneStepHeight = CDbl(TB_SHeight.Text) + CDbl(TB_GH.Text)
    End Sub

    ''' <summary>
    ''' Updates the step width and general calculation when the stone width changes. For the C
    ''' structure type it also raises the outer radius to at least inner radius plus width.
    ''' </summary>
    Private Sub ApplyStructureValues(sender As Object, e As TextChangedEventArgs) Handles TB_SWidth.TextChanged

        ' Skips changes raised before the main window is set, and skips when the chosen structure
        ' has no tag to compare.
        If AppState.MainWindow Is Nothing Then Exit Sub
        If CB_Structure.SelectedItem.Tag Is Nothing Then Exit Sub

        AppState.RestrictText(sender)

        ' Splits the width into four stones separated by three vertical gaps, then adds one gap.
        ' Width 250 with gap 10 gives (250 - 30) / 4 + 10 = 65.
        If TB_GV IsNot Nothing Then AppState.StoneStepWidth = (CDbl(TB_SWidth.Text) - 3 * CDbl(TB_GV.Text)) / 4 + CDbl(TB_GV.Text)
        AppState.Calculate_General()
        If CB_Structure.SelectedItem.Tag.ToString = ConstructionType.CSTRUCT Then
            If TB_OuterRad.Tag Is Nothing Then Exit Sub
            ' The outer radius box's Tag holds its value setting, whose MinVal and Format are read
            ' and changed below.
            Dim TB_OuterRad_VSet As Class_ValueSetting = TB_OuterRad.Tag

            Try
                ' Only when both inner radius and width are positive. The outer Try silently
                ' ignores text in either box that does not convert.
                If CDbl(TB_InnerRad.Text) > 0 And CInt(TB_SWidth.Text) > 0 Then
                    ' Example: inner radius 100 and width 40 set MinVal to 140, so an outer radius
                    ' of 120 is replaced by "140" in the setting's format.
                    TB_OuterRad_VSet.MinVal = CDbl(TB_InnerRad.Text) + CInt(TB_SWidth.Text)
                    Try
                        If CInt(TB_OuterRad.Text) < TB_OuterRad_VSet.MinVal Then TB_OuterRad.Text = Format(TB_OuterRad_VSet.MinVal,
                                                                                                            TB_OuterRad_VSet.Format)
                    Catch
                        ' Outer radius text that does not convert to an integer is also replaced
                        ' by the minimum.
                        TB_OuterRad.Text = Format(TB_OuterRad_VSet.MinVal, TB_OuterRad_VSet.Format)
                    End Try
                End If
            Catch

            End Try
        End If

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Checked can fire during window setup before AppState.MainWindow is assigned, so the call is
    ''' skipped until then. The main window's edge image is passed to SwapImages together with this
    ''' window's rounding image.
    ''' </summary>
    Private Sub RefreshEdgeImage(sender As Object, e As RoutedEventArgs) Handles RB_Rounding.Checked
        If AppState.MainWindow Is Nothing Then Exit Sub
        AppState.SwapImages(AppState.MainWindow.Img_Edge, Img_Rounding)
    End Sub

    ''' <summary>
    ''' Same as the rounding case, but passes the bevel image Img_Fase.
    ''' </summary>
    Private Sub RefreshEdgeImageFase(sender As Object, e As RoutedEventArgs) Handles RB_Fase.Checked
        If AppState.MainWindow Is Nothing Then Exit Sub
        AppState.SwapImages(AppState.MainWindow.Img_Edge, Img_Fase)
    End Sub
End Class
End Namespace
