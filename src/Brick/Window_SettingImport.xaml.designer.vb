Imports System
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation


Namespace Brick
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Window_SettingImport
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Window1 As Brick.Window_SettingImport

    Friend WithEvents LbL_Path As System.Windows.Controls.Label

    Friend WithEvents TV_Dir As System.Windows.Controls.TreeView

    Friend WithEvents LB_Name As System.Windows.Controls.ListBox

    Friend WithEvents TBl_Comment As System.Windows.Controls.TextBlock

    Friend WithEvents Brd_Preview As System.Windows.Controls.Border

    Friend WithEvents Img_Preview As System.Windows.Controls.Image

    Friend WithEvents Brd_SourcePreview As System.Windows.Controls.Border

    Friend WithEvents Pnl_Source As System.Windows.Controls.StackPanel

    Friend WithEvents Img_SP1 As System.Windows.Controls.Image

    Friend WithEvents Img_SP2 As System.Windows.Controls.Image

    Friend WithEvents Img_SP3 As System.Windows.Controls.Image

    Friend WithEvents Img_SP4 As System.Windows.Controls.Image

    Friend WithEvents TBl_SettState As System.Windows.Controls.TextBlock

    Friend WithEvents Lbl_WindowState As System.Windows.Controls.Label

    Friend WithEvents Chb_Overwrite As System.Windows.Controls.CheckBox

    Friend WithEvents Chb_DelFile As System.Windows.Controls.CheckBox

    Friend WithEvents Chb_Source As System.Windows.Controls.CheckBox

    Friend WithEvents RB_BaseSetting As System.Windows.Controls.RadioButton

    Friend WithEvents RB_Setting As System.Windows.Controls.RadioButton

    Friend WithEvents RB_Project As System.Windows.Controls.RadioButton

    Friend WithEvents Lbl_Project As System.Windows.Controls.Label

    Friend WithEvents CB_Project As System.Windows.Controls.ComboBox

    Friend WithEvents Btn_OK As System.Windows.Controls.Button

    Friend WithEvents Btn_Cancel As System.Windows.Controls.Button

    Friend WithEvents Btn_Delete As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/Brick;v1.6.0.0;component/window/window_settingimport.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)

    End Sub

    '''<summary>
    '''Connect
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Window1 = CType(target, Brick.Window_SettingImport)
            Return
        End If
        If (connectionId = 2) Then
            Me.LbL_Path = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 3) Then
            Me.TV_Dir = CType(target, System.Windows.Controls.TreeView)
            Return
        End If
        If (connectionId = 4) Then
            Me.LB_Name = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.TBl_Comment = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 6) Then
            Me.Brd_Preview = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 7) Then
            Me.Img_Preview = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 8) Then
            Me.Brd_SourcePreview = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 9) Then
            Me.Pnl_Source = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 10) Then
            Me.Img_SP1 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 11) Then
            Me.Img_SP2 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 12) Then
            Me.Img_SP3 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 13) Then
            Me.Img_SP4 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 14) Then
            Me.TBl_SettState = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 15) Then
            Me.Lbl_WindowState = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 16) Then
            Me.Chb_Overwrite = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Chb_DelFile = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.Chb_Source = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.RB_BaseSetting = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 20) Then
            Me.RB_Setting = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 21) Then
            Me.RB_Project = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 22) Then
            Me.Lbl_Project = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 23) Then
            Me.CB_Project = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 24) Then
            Me.Btn_OK = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 25) Then
            Me.Btn_Cancel = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 26) Then
            Me.Btn_Delete = CType(target, System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
End Namespace
