Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Brick

Namespace Helpers

''' <summary>
''' Input rules of the number boxes (Tag = Class_ValueSetting) and the tooltips of all windows.
''' </summary>
Partial Public Module AppState

    ''' <summary>
    ''' What the key filter lets into a box. VALUE boxes take whole numbers only; the others take
    ''' one decimal separator when their Tag's format has decimals. InLimit marks boxes with fixed
    ''' limits, Limit the shadow width and corner (the corner sets the shadow's maximum),
    ''' LostFocus the stone and row counts.
    ''' </summary>
    Public Enum HotkeyScope
        InLimit
        Limit
        LostFocus
        VALUE
    End Enum

    ''' <summary>
    ''' The short helps (Data\Shorthelps.xml), read on the first tooltip.
    ''' </summary>
    Private _ShortHelps As Class_Shorthelps

    ''' <summary>
    ''' Every tooltip relay: while "Show tooltips" is checked the control shows its short help,
    ''' looked up by its Name; while it is unchecked the tooltip is cancelled.
    ''' </summary>
    Public Sub OnToolTipOpening(ByVal sender As Object, ByVal e As ToolTipEventArgs)
        If MainWindow Is Nothing OrElse Not MainWindow.Chb_ShowToolTip.IsChecked.GetValueOrDefault() Then
            e.Handled = True
            Exit Sub
        End If
        If _ShortHelps Is Nothing Then
            Try
                _ShortHelps = Class_Shorthelps.XMLDeserialize(DataFolder & "Shorthelps.xml")
            Catch
                ' Without the file every control keeps the tooltip its XAML gives it.
                _ShortHelps = New Class_Shorthelps
            End Try
        End If
        Dim Element As FrameworkElement = sender
        Dim Help As Class_Shorthelp = _ShortHelps.Get_Shorthelp(Element.Name)
        If Help IsNot Nothing Then Element.ToolTip = Help.Text
    End Sub

    ''' <summary>
    ''' The value setting of a number box, or Nothing for any other control (a name box, or a box
    ''' before InitValueSettings gave it one).
    ''' </summary>
    Private Function ValueSettingOf(ByVal sender As Object) As Class_ValueSetting
        Dim Box As TextBox = TryCast(sender, TextBox)
        If Box Is Nothing Then Return Nothing
        Return TryCast(Box.Tag, Class_ValueSetting)
    End Function

    ''' <summary>
    ''' The text check of every number box (typed text, pasted text, and after its limits change):
    ''' puts the box back within its Tag's limits. Message is the caller's StringTable text; the
    ''' check does not use it.
    ''' </summary>
    Public Sub RestrictText(ByVal sender As Object, Optional ByVal Message As String = "")
        Dim Setting As Class_ValueSetting = ValueSettingOf(sender)
        If Setting Is Nothing Then Exit Sub
        Dim Box As TextBox = sender
        Dim Checked As String = LimitedText(Box.Text, Setting)
        If Checked <> Box.Text Then
            Box.Text = Checked
            Box.CaretIndex = Checked.Length
        End If
    End Sub

    ''' <summary>
    ''' Steps a number box by its Tag's StepWidth within its limits. False for a box without a Tag.
    ''' </summary>
    Private Function StepBox(ByVal sender As Object, ByVal Up As Boolean) As Boolean
        Dim Setting As Class_ValueSetting = ValueSettingOf(sender)
        If Setting Is Nothing Then Return False
        Dim Box As TextBox = sender
        ' The stepped box takes the focus, so the checks the window runs when a box is left (end
        ' angle, pitch, span) follow when the user moves on.
        Box.Focus()
        Box.Text = LimitedText(Box.Text, Setting, If(Up, Setting.StepWidth, -Setting.StepWidth))
        Box.CaretIndex = Box.Text.Length
        Return True
    End Function

    ''' <summary>
    ''' The wheel over a number box steps its value up or down by one step.
    ''' </summary>
    Public Sub GeneralMouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        If StepBox(sender, e.Delta > 0) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Releasing the Up or Down arrow in a number box steps its value like the wheel.
    ''' </summary>
    Public Sub GeneralPreviewKeyUp(ByVal sender As Object, ByVal Key As String)
        If Key = "Up" Or Key = "Down" Then StepBox(sender, Key = "Up")
    End Sub

    ''' <summary>
    ''' The key filter of the number boxes: True when the key must not reach the box. Digits,
    ''' editing and moving keys and Ctrl shortcuts pass; a decimal separator passes once per box,
    ''' and only where the scope and the Tag's format allow decimals. A box without a Tag takes
    ''' every key.
    ''' </summary>
    Public Function GeneralPreviewKeyDown(ByVal sender As Object, ByVal Scope As HotkeyScope, ByVal Key As String) As Boolean
        Dim Setting As Class_ValueSetting = ValueSettingOf(sender)
        If Setting Is Nothing Then Return False
        ' Pasted text goes through the text check.
        If (Keyboard.Modifiers And ModifierKeys.Control) <> 0 Then Return False
        If Key Like "D#" Or Key Like "NumPad#" Then Return False
        Select Case Key
            Case "Back", "Delete", "Tab", "Left", "Right", "Up", "Down", "Home", "End", "Return", "Enter", "Escape"
                Return False
        End Select
        Dim Separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Key = "Decimal" Or (Key = "OemPeriod" And Separator = ".") Or (Key = "OemComma" And Separator = ",") Then
            If Scope = HotkeyScope.VALUE Or Not Setting.Format.Contains(".") Then Return True
            ' A second separator is refused unless it replaces the selected one.
            Dim Box As TextBox = sender
            Return Box.Text.Remove(Box.SelectionStart, Box.SelectionLength).Contains(Separator)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Keeps the stone steps current after a size box changes: StoneStepHeight is the stone height
    ''' plus the joint, StoneStepWidth one of the four stones in the width plus a joint. A box that
    ''' holds no number yet leaves its step as it was.
    ''' </summary>
    Public Sub Calculate_General()
        If MainWindow Is Nothing Then Exit Sub
        Dim Height, JointH, Width, JointV As Double
        With MainWindow
            If Double.TryParse(.TB_SHeight.Text, Height) And Double.TryParse(.TB_GH.Text, JointH) Then StoneStepHeight = Height + JointH
            If Double.TryParse(.TB_SWidth.Text, Width) And Double.TryParse(.TB_GV.Text, JointV) Then StoneStepWidth = (Width - 3 * JointV) / 4 + JointV
        End With
    End Sub

    ''' <summary>
    ''' Gives every number box of the main window its Tag: minimum, maximum, wheel step, format.
    ''' Sizes are pixels. MaxVal -1 means no maximum: the stone size maximum comes from the loaded
    ''' texture, the shadow width maximum (twice the corner) from the corner box. The outer radius
    ''' minimum is raised to inner radius plus stone width, and the end angle's MinVal is the
    ''' smallest span between start and end angle.
    ''' </summary>
    Public Sub InitValueSettings()
        With MainWindow
            .TB_TW.Tag = New Class_ValueSetting(10, 10000, 10, "0")
            .TB_TH.Tag = New Class_ValueSetting(10, 10000, 10, "0")
            .TB_SHeight.Tag = New Class_ValueSetting(1, -1, 1, "0")
            .TB_SWidth.Tag = New Class_ValueSetting(1, -1, 1, "0")
            .TB_GH.Tag = New Class_ValueSetting(0, 100, 1, "0.#")
            .TB_GV.Tag = New Class_ValueSetting(0, 100, 1, "0.#")
            .TB_Corner.Tag = New Class_ValueSetting(0, 100, 1, "0.#")
            .TB_ShadWidth.Tag = New Class_ValueSetting(0, -1, 0.5, "0.#")
            .TB_OverlapX.Tag = New Class_ValueSetting(0, 100, 1, "0")
            .TB_OverlapY.Tag = New Class_ValueSetting(0, 100, 1, "0")
            .TB_SCnt.Tag = New Class_ValueSetting(1, 99, 1, "0")
            .TB_RCnt.Tag = New Class_ValueSetting(1, 99, 1, "0")
            .TB_2CRCnt.Tag = New Class_ValueSetting(1, 99, 1, "0")
            .TB_Pitch.Tag = New Class_ValueSetting(1, 10000, 1, "0")
            .TB_Span.Tag = New Class_ValueSetting(2, 10000, 1, "0")
            .TB_InnerRad.Tag = New Class_ValueSetting(0, 10000, 1, "0")
            .TB_OuterRad.Tag = New Class_ValueSetting(1, 10000, 1, "0")
            .TB_StartAngle.Tag = New Class_ValueSetting(0, 360, 1, "0")
            .TB_EndAngle.Tag = New Class_ValueSetting(1, 360, 1, "0")
        End With
    End Sub

End Module

''' <summary>
''' The number box rule on its own, apart from AppState, whose WPF-typed fields keep it from loading
''' where WPF does not run (the tests).
''' </summary>
Public Module NumberBoxRules

    ''' <summary>
    ''' The text a box must show after moving its value by StepBy: text that is no number gives
    ''' MinVal; a value outside MinVal..MaxVal gives the nearest limit. A MaxVal below MinVal (-1)
    ''' means no maximum. A text left as it is comes back unchanged, any other in the Tag's format.
    ''' </summary>
    Public Function LimitedText(ByVal Text As String, ByVal Setting As Class_ValueSetting, Optional ByVal StepBy As Double = 0) As String
        If Not IsNumeric(Text) Then Return Format(Setting.MinVal, Setting.Format)
        Dim Value As Double = CDbl(Text)
        Dim Limited As Double = Value + StepBy
        If Setting.MaxVal >= Setting.MinVal And Limited > Setting.MaxVal Then Limited = Setting.MaxVal
        If Limited < Setting.MinVal Then Limited = Setting.MinVal
        If Limited = Value Then Return Text
        Return Format(Limited, Setting.Format)
    End Function

End Module

End Namespace
