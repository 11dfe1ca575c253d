' Handles the events of this brick window's controls, and most of them read or update the window's
' shared fields. Pitch and span text boxes feed _ArcSegmentCalc, whose radius and angles are
' written back into the inner radius, start angle and end angle boxes. Two radio buttons switch
' which input panel is enabled. A slider scales the target texture preview and its reference and
' measurement overlays. Another slider changes the stack count of Pictures and asks for
' confirmation before reducing it. SettingLoading, MainWindow and Settingchanged act as guards so
' handlers stay idle while a setting is loaded, before the main window exists, or while a handler
' is resetting a control itself.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Helpers

Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each RelayToolTip handler passes its sender and arguments unchanged to
    ''' AppState.OnToolTipOpening, so the tooltip content and behaviour for these controls is
    ''' decided there.
    ''' </summary>
    Private Sub RelayToolTipOne(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Btn_ImportSetting.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    ''' <summary>
    ''' Loads the setting of the picture shown in the selected cell. It does nothing if no cell is
    ''' selected or no picture is stored under the image's Tag.
    ''' </summary>
    Private Sub LoadSelectedPictureSetting(ByVal e As Object, ByVal o As System.Windows.RoutedEventArgs) Handles Btn_OtSetting.Click
        Dim c As Controls.Image
        Dim p As Picture

        If SelectedCell Is Nothing Then Exit Sub

        c = SelectedCell.Child
        ' The Tag of the cell's image is the key into Pictures.
        p = Pictures(c.Tag)
        If p Is Nothing Then Exit Sub
        LoadSetting(p.Setting, True)


    End Sub

    Private Sub RelayToolTipTwo(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Btn_OtSetting.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    ''' <summary>
    ''' All four wheel handlers pass the sender on to ZoomImage, so one routine serves every texture
    ''' image.
    ''' </summary>
    Private Sub ZoomImageOnWheelGrooveTex(ByVal e As Object, ByVal o As System.Windows.Input.MouseWheelEventArgs) Handles Img_GrooveTex.MouseWheel
        ZoomImage(e, o)
    End Sub

    Private Sub ZoomImageOnWheelColTex(ByVal e As Object, ByVal o As System.Windows.Input.MouseWheelEventArgs) Handles Img_ColTex.MouseWheel
        ZoomImage(e, o)

    End Sub

    Private Sub ZoomImageOnWheelColTex2(ByVal e As Object, ByVal o As System.Windows.Input.MouseWheelEventArgs) Handles Img_ColTex2.MouseWheel
        ZoomImage(e, o)

    End Sub

    Private Sub ZoomImageOnWheelColTex3(ByVal e As Object, ByVal o As System.Windows.Input.MouseWheelEventArgs) Handles Img_ColTex3.MouseWheel
        ZoomImage(e, o)
    End Sub

    ''' <summary>
    ''' Recomputes the arc geometry from pitch and span on every span edit. CInt rounds each result
    ''' to the nearest integer and sends halves to even, so a radius of 12.5 is shown as 12.
    ''' </summary>
    Private Sub OnSpanTextChanged(ByVal e As Object, ByVal o As System.Windows.Controls.TextChangedEventArgs) Handles TB_Span.TextChanged

        If MainWindow Is Nothing Then Exit Sub
        If SettingLoading Then Exit Sub

        ' Skips text boxes that have no logical parent yet.
        If e.Parent Is Nothing Then Exit Sub
        ' An empty or zero entry falls back to the Tag's MinVal. Setting Text raises this
        ' handler again with that value.
        If Val(e.Text) = 0 Then e.Text = e.Tag.MinVal

        ' An empty pitch gives no pair to compute from, and CInt on an empty string would throw.
        If TB_Pitch.Text = "" Then Exit Sub

        ' The same third argument, 270, is passed at every call site in this class.
        _ArcSegmentCalc.Calculate(CInt(TB_Pitch.Text), CInt(TB_Span.Text), 270)
        TB_InnerRad.Text = CStr(CInt(_ArcSegmentCalc.Radius))
        ' Runs after TB_InnerRad has been written, so any value it reads from that box is already
        ' the new one.
        RefreshOuterRadiusText(Nothing, Nothing)
        TB_StartAngle.Text = CStr(CInt(_ArcSegmentCalc.StartAngle))
        TB_EndAngle.Text = CStr(CInt(_ArcSegmentCalc.EndAngle))

    End Sub

    ''' <summary>
    ''' Enforces the span-to-pitch rule only when the box loses focus, so the user can type freely.
    ''' Example: with pitch 40 and span 60, the span becomes 80, and that change raises
    ''' OnSpanTextChanged, which recomputes the arc.
    ''' </summary>
    Private Sub EnsureSpanAtLeastTwicePitch(ByVal e As Object, ByVal o As System.Windows.RoutedEventArgs) Handles TB_Span.LostFocus

        If MainWindow Is Nothing Then Exit Sub
        If SettingLoading Then Exit Sub

        If e.Parent Is Nothing Then Exit Sub
        If Val(e.Text) = 0 Then e.Text = e.Tag.MinVal

        If TB_Pitch.Text = "" Then Exit Sub
        If CInt(TB_Span.Text) < 2 * CInt(TB_Pitch.Text) Then TB_Span.Text = CStr(CInt(TB_Pitch.Text) * 2)

    End Sub

    ''' <summary>
    ''' Mirrors OnSpanTextChanged and is triggered from the pitch side. It needs a non-empty span
    ''' before it calls Calculate.
    ''' </summary>
    Private Sub OnPitchTextChanged(ByVal e As Object, ByVal o As System.Windows.Controls.TextChangedEventArgs) Handles TB_Pitch.TextChanged

        If MainWindow Is Nothing Then Exit Sub
        If SettingLoading Then Exit Sub

        If e.Parent Is Nothing Then Exit Sub
        If Val(e.Text) = 0 Then e.Text = e.Tag.MinVal

        If TB_Span.Text = "" Then Exit Sub

        _ArcSegmentCalc.Calculate(CInt(TB_Pitch.Text), CInt(TB_Span.Text), 270)
        TB_InnerRad.Text = CStr(CInt(_ArcSegmentCalc.Radius))
        RefreshOuterRadiusText(Nothing, Nothing)
        TB_StartAngle.Text = CStr(CInt(_ArcSegmentCalc.StartAngle))
        TB_EndAngle.Text = CStr(CInt(_ArcSegmentCalc.EndAngle))

    End Sub

    ''' <summary>
    ''' Keeps the pitch at no more than half the span when the box loses focus. Example: with span
    ''' 80 and pitch 50, 50 &gt; 40, so the pitch is set to 40, and OnPitchTextChanged then
    ''' recalculates.
    ''' </summary>
    Private Sub ClampPitchToHalfSpan(ByVal e As Object, ByVal o As System.Windows.RoutedEventArgs) Handles TB_Pitch.LostFocus

        If MainWindow Is Nothing Then Exit Sub
        If SettingLoading Then Exit Sub

        If e.Parent Is Nothing Then Exit Sub
        If Val(e.Text) = 0 Then e.Text = e.Tag.MinVal

        If TB_Span.Text = "" Then Exit Sub
        If CInt(TB_Pitch.Text) > 0.5 * CDbl(TB_Span.Text) Then TB_Pitch.Text = CStr(CInt(CDbl(TB_Span.Text) / 2))

    End Sub

    ''' <summary>
    ''' The two radio buttons are kept exclusive in code. The active panel gets a mid-gray
    ''' background and the inactive one gets DimGray. Entering span mode also recalculates the arc
    ''' at once, so the derived boxes match the current pitch and span.
    ''' </summary>
    Private Sub SelectSpanMode(ByVal e As Object, ByVal o As System.Windows.RoutedEventArgs) Handles RB_Span.Checked

        If MainWindow Is Nothing Then Exit Sub

        RB_Radius.IsChecked = False
        Pnl_Radius.IsEnabled = False
        Pnl_Span.IsEnabled = True
        Pnl_Radius.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DimGray)
        Pnl_Span.Background = New SolidColorBrush(Color.FromArgb(255, 128, 128, 128))

        _ArcSegmentCalc.Calculate(CInt(TB_Pitch.Text), CInt(TB_Span.Text), 270)
        TB_InnerRad.Text = CStr(CInt(_ArcSegmentCalc.Radius))
        RefreshOuterRadiusText(Nothing, Nothing)
        TB_StartAngle.Text = CStr(CInt(_ArcSegmentCalc.StartAngle))
        TB_EndAngle.Text = CStr(CInt(_ArcSegmentCalc.EndAngle))

    End Sub

    ''' <summary>
    ''' Radius mode only swaps which panel is enabled and coloured. It does not recalculate, so the
    ''' derived boxes keep their last values.
    ''' </summary>
    Private Sub SelectRadiusMode(ByVal e As Object, ByVal o As System.Windows.RoutedEventArgs) Handles RB_Radius.Checked

        If MainWindow Is Nothing Then Exit Sub

        RB_Span.IsChecked = False

        Pnl_Span.IsEnabled = False
        Pnl_Radius.IsEnabled = True
        Pnl_Radius.Background = New SolidColorBrush(Color.FromArgb(255, 128, 128, 128))
        Pnl_Span.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DimGray)

    End Sub

    Private Sub RelayToolTipThree(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Sld_TexScale.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    ''' <summary>
    ''' The slider value is a percentage and _TexScale is the same value as a fraction. Example: a
    ''' value of 150 gives "150%" and _TexScale 1.5, so a 400x300 bitmap is shown at 600x450. With
    ''' _Scale 0.5 the combined label is Math.Round(75 + 0.5), which is 76%.
    ''' </summary>
    Private Sub OnTextureZoomChanged(ByVal o As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles Sld_TexScale.ValueChanged

        Lbl_TexScale.Content = o.Value & "%"

        _TexScale = o.Value / 100

        If Not TargetBitmap Is Nothing Then

            Img_TargTex.Width = CInt(TargetBitmap.PixelWidth * _TexScale)
            Img_TargTex.Height = CInt(TargetBitmap.PixelHeight * _TexScale)

            If _Scale <> 0 Then
                Lbl_Scale.Content = CStr(Math.Round(_TexScale * 100 * _Scale + 0.5)) & "%"
            End If
        End If

        ' Sizes the overlays by the combined factor _Scale * _TexScale. The reference image is 180
        ' units high at factor 1, and the square measurement image is 110 units.
        If Not Img_Ref Is Nothing And _Scale <> 0 Then
            Img_Ref.Height = 180 * _Scale * _TexScale
            ' When the combined factor is above 5, the measurement image is hidden whatever the
            ' reference image's visibility is.
            If _Scale * _TexScale > 5 Then
                Img_Meas.Visibility = System.Windows.Visibility.Hidden
            Else
                Img_Meas.Visibility = Img_Ref.Visibility
                Img_Meas.Height = 110 * _Scale * _TexScale
                Img_Meas.Width = Img_Meas.Height

                ' Places the measurement image 30 units in from the bottom-right corner of SV_Tex.
                ' Example: with an 800x600 viewer at factor 1, the margin is (660, 460).
                Img_Meas.Margin = New Thickness(SV_Tex.ActualWidth - 110 * _Scale * _TexScale - 30, SV_Tex.ActualHeight - 110 * _Scale * _TexScale - 30, 0, 0)

            End If
        End If


    End Sub

    Private Sub RelayToolTipFour(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles ChB_VariateContour.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub RelayToolTipFive(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles CB_Closure.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub RelayToolTipSix(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles RB_Span.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub RelayToolTipSeven(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles RB_Radius.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub RelayToolTipEight(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Sld_CVGrade.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub OnStackCountMouseUp(ByVal e As Object, ByVal o As System.Windows.Input.MouseButtonEventArgs) Handles Sld_StackCount.PreviewMouseUp

    End Sub

    Private Sub RelayToolTipNine(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Sld_StackCount.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    ''' <summary>
    ''' Applies a new stack count from the slider. Settingchanged makes the handler return at once
    ''' when the handler itself resets the slider.
    ''' </summary>
    Private Sub OnStackCountChanged(ByVal o As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles Sld_StackCount.ValueChanged

        If Settingchanged Then Exit Sub

        ' A value below Pictures.Count is a reduction. The message box warns that material is lost
        ' and asks for confirmation.
        If Sld_StackCount.Value < Pictures.Count Then
            Dim result = MsgBox("Die Anzahl der Fäden wird reduziert. Bei weniger Fäden geht das Material verloren." & vbCrLf &
                                "Die Funktion ist nur im Weberei- Modus zu empfehlen  Eine Reduzierung?", MsgBoxStyle.OkCancel, "Achtung")
            ' On cancel, the slider is set back to the stored StackCount. The flag is set around
            ' that assignment, so the ValueChanged it raises is ignored.
            If result = MsgBoxResult.Cancel Then
                e.Handled = True
                Settingchanged = True
                Sld_StackCount.Value = Pictures.StackCount
                Settingchanged = False
            Else
                ' CShort rounds the slider's Double to the nearest integer before it is stored.
                Pictures.StackCount = CShort(Sld_StackCount.Value)
                ChangeEndStackNumbers()
                Lbl_TexCount.Content = Sld_StackCount.Value
            End If


        Else
            ' Values not below Pictures.Count are stored without asking.
            Pictures.StackCount = CShort(Sld_StackCount.Value)
        End If

        ' The label shows the stored count, so after a cancel it still shows the old value.
        Lbl_StackCount.Content = CStr(Pictures.StackCount) & " Fäden"


    End Sub


#Region "DETAIL NAVIGATION"

    Private Sub RelayToolTipTen(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Btn_OpenTemplate.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub RelayToolTipEleven(ByVal e As Object, ByVal o As System.Windows.Controls.ToolTipEventArgs) Handles Btn_SaveTemplate.ToolTipOpening
        AppState.OnToolTipOpening(e, o)
    End Sub

#End Region

End Class
End Namespace
