' Wires the window's reference-image, variance, repeat-count and edge controls to shared
' application state. The show-reference check box shows or hides the reference and measurement
' images together. The measurement image is repositioned whenever the texture scroll viewer
' resizes, and it passes wheel input on to that viewer. The variance slider writes an inverted
' fraction into the shared Irregularity value. The repeat-count text box hands wheel, key and text
' filtering to shared helpers, and every tooltip-opening event goes to one common handler.
#Region " Imports "

Imports System.Type
Imports System.Math
Imports System.IntPtr
Imports System.BitConverter
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Media3D
Imports System.Windows.Markup
Imports System.Windows.Input
Imports System.Windows.Threading

#End Region

Namespace Brick
Partial Public Class Window_Brick
    Inherits Global.System.Windows.Window

#Region " Shakr3D "

#Region " Follow "

    Private Sub ShowReferenceImages(ByVal e As Object, ByVal o As RoutedEventArgs) Handles ChB_ShowRef.Checked
        ' Checked can fire while the XAML is still loading, before the image fields are assigned,
        ' so the handler returns early in that case.
        If Img_Ref Is Nothing Then Return
        Img_Ref.Visibility = Visibility.Visible
        Img_Meas.Visibility = Visibility.Visible
    End Sub

    Private Sub ForwardToolTipShowRef(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles ChB_ShowRef.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub HideReferenceImages(ByVal e As Object, ByVal o As RoutedEventArgs) Handles ChB_ShowRef.Unchecked
        If Img_Ref Is Nothing Then Return
        Img_Ref.Visibility = Visibility.Hidden
        Img_Meas.Visibility = Visibility.Hidden
    End Sub

    Private Sub UpdateMeasureImageMargin(ByVal e As Object, ByVal o As SizeChangedEventArgs) Handles SV_Tex.SizeChanged
        If Img_Meas Is Nothing Then Return
        ' Positions the image through its left and top margins so it sits 48 pixels in from the
        ' right edge and 30 from the bottom; an 800x600 viewer with a 100x50 image gives margins
        ' of 652 and 520.
        Img_Meas.Margin = New Thickness(SV_Tex.ActualWidth - Img_Meas.ActualWidth - 48, SV_Tex.ActualHeight - Img_Meas.ActualHeight - 30, 0, 0)
    End Sub

    Private Sub ForwardMouseWheelToView(ByVal e As Object, ByVal o As MouseWheelEventArgs) Handles Img_Meas.MouseWheel
        ' Re-raises the same wheel event on the scroll viewer so scrolling still works while the
        ' pointer is over the image, then marks it handled so it does not also bubble on from the
        ' image.
        SV_Tex.RaiseEvent(o)
        o.Handled = True
    End Sub

#End Region

#Region " FATHER Variance "

    Private Sub ForwardToolTipVariance(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles Sld_Variance.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub OnVarianceSliderChanged(ByVal o As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sld_Variance.ValueChanged
        ' Maps the percentage inversely: a slider value of 0 gives 1, 25 gives 0.75 and 100 gives
        ' 0.
        Helpers.AppState.Irregularity = 1 - (Sld_Variance.Value / 100)
    End Sub

#End Region

#Region " Repeat Count "

#Region " 2RCnt "

    Private Sub OnTextBoxMouseWheel2(ByVal e As Object, ByVal o As MouseWheelEventArgs) Handles TB_2CRCnt.MouseWheel
        Helpers.AppState.GeneralMouseWheel(CType(e, TextBox), o)
    End Sub

    Private Sub OnTextBoxKeyDown(ByVal e As Object, ByVal o As KeyEventArgs) Handles TB_2CRCnt.PreviewKeyDown
        ' PreviewKeyDown runs before the text box handles the key. A True result from GeneralPreviewKeyDown
        ' marks the key handled, so the text box never receives it.
        o.Handled = Helpers.AppState.GeneralPreviewKeyDown(e, Helpers.AppState.HotkeyScope.VALUE, o.Key.ToString)
    End Sub

    Private Sub OnTextBoxTextChanged(ByVal e As Object, ByVal o As TextChangedEventArgs) Handles TB_2CRCnt.TextChanged
        ' Runs on every edit, passing the box and a string-table entry to the shared text filter.
        Helpers.AppState.RestrictText(CType(e, TextBox), ResourceStrings.StringTable.GetString(11660))
    End Sub

    Private Sub ForwardToolTip2CRCnt(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles TB_2CRCnt.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

#End Region

    Private Sub ForwardToolTipRCnt(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles SP_RCnt.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

#End Region

#Region " Edges "

    Private Sub ForwardToolTipEdgeRandom(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles ChB_EdgeRandom.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub ForwardToolTipHeightRandom(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles ChB_HeightRandom.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

    Private Sub ForwardToolTipERandom(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles Sld_ERandom.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

#Region " Edges Height Random "

    Private Sub ForwardToolTipHRandom(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles Sld_HRandom.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
