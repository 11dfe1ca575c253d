Imports System.Windows.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Imports Ceashakr.CSK
Imports System.Drawing.Drawing2D


Namespace Brick
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Window_Brick
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region "Init"
    ''' <summary>
    ''' Microsoft.Win32.SaveFileDialog is the WPF dialog, not the Windows Forms one. The field is
    ''' Nothing until something assigns it. Its ShowDialog returns a Nullable(Of Boolean) that is
    ''' True only when the user confirms a file name, so compare the result with True.
    ''' </summary>
    Private _saveDialog As Microsoft.Win32.SaveFileDialog 'freier SaveFileDialog
    ''' <summary>
    ''' Starts False and is not set in New, so any handler that reads it while InitializeComponent
    ''' is running sees False.
    ''' </summary>
    Private _isInitialized As Boolean
#End Region

#Region "Initialisier Fenster"

#End Region

    ''' <summary>
    ''' InitializeComponent loads the XAML and, through the IComponentConnector implementation,
    ''' assigns every named element to its Friend WithEvents field. Until it returns, those fields
    ''' are Nothing, so any code added to this constructor that touches a control must come after
    ''' the call. Handlers declared with Handles are attached as each field is assigned. One can
    ''' therefore run while the markup is still being applied, for instance when a slider's Value or
    ''' a check box's IsChecked is set in XAML. At that moment, controls not yet created are still
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each field below matches an element with the same x:Name in the XAML and is assigned when
    ''' that markup loads. The field name and the x:Name must change together. WithEvents lets other
    ''' parts of this class attach handlers with Handles, and assigning a different control to one
    ''' of these fields moves those handlers to the new control.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Brd_ColTex As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_ColTex As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Brd_GrooveTex As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_GrooveTex As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Brd_ColTex2 As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_ColTex2 As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Brd_ColTex3 As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_ColTex3 As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_GrooveClear As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_TexCol2Clear As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_TexCol3Clear As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Tex2 As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Content is an Object. A number placed here is shown through its ToString, so reading it back
    ''' for arithmetic means converting it again, with the same culture concerns as the text boxes.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_ColtexWidth As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_ColtexHeight As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Tex1 As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_GroovetexWidth As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_GroovetexHeight As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Texture3Label As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex2Width As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex2Height As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Texture4Label As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex3Width As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex3Height As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_SaveSetting As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Cancel As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Register As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Info As System.Windows.Controls.Button
    
    ''' <summary>
    ''' SelectedIndex is -1 and SelectedItem is Nothing while no entry is selected. That is also the
    ''' state after the selected item is removed while the list is cleared or refilled, and
    ''' SelectionChanged fires for that transition too. CB_Structure, CB_Closure, CB_Arc_Preset and
    ''' CB_ArcType behave the same way.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents CB_Setting As System.Windows.Controls.ComboBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Start As System.Windows.Controls.Button
    
    ''' <summary>
    ''' Slider coerces Value into the Minimum to Maximum range. Setting an out-of-range value from
    ''' code stores the clamped value, and ValueChanged reports that value, not the requested one.
    ''' The same holds for every slider below.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sldr_Bright As System.Windows.Controls.Slider
    
    ''' <summary>
    ''' IsChecked is a Nullable(Of Boolean) and is Nothing when a three-state check box is
    ''' indeterminate. Converting Nothing directly to Boolean throws InvalidOperationException, so
    ''' read it with = True or GetValueOrDefault. This applies to every check box in this window.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_ShowToolTip As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_LoadBaseSets As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_AutoStack As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_ShowRef As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_StackCount As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Value is a Double even though this slider stands for a count. CInt rounds ties to even, so
    ''' 2.5 becomes 2 and 3.5 becomes 4. Where whole numbers matter, choose the rounding explicitly.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_StackCount As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Default_Settings As System.Windows.Controls.Grid
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_ShadWidth As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_VariateContour As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_CVGrade As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_Variance As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_LightAlpha As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_ShadAlpha As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_TW As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_TH As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_Scale As System.Windows.Controls.Slider
    
    ''' <summary>
    ''' A TextBlock displays Text, while a Label displays Content. Values are not shared between
    ''' TBl_Ilum and Lbl_Ilum, and only the Label hides underscores as access keys.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TBl_Ilum As System.Windows.Controls.TextBlock
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_Ilum As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Ilum As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Struct_Setting As System.Windows.Controls.Grid
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents CB_Structure As System.Windows.Controls.ComboBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Closure As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents CB_Closure As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Text is always a String and can be empty. A size typed here has to be parsed, and empty or
    ''' non-numeric input handled, wherever it is read. Parsing without an explicit culture follows
    ''' the current culture, so "1,5" and "1.5" are read differently on different systems. The same
    ''' applies to the other numeric text boxes, such as TB_ShadWidth, TB_TW, TB_TH, TB_Corner,
    ''' TB_GH, TB_GV, TB_OverlapX, TB_OverlapY, TB_SCnt, TB_RCnt, TB_2CRCnt, TB_Span, TB_Pitch,
    ''' TB_InnerRad, TB_OuterRad, TB_StartAngle and TB_EndAngle.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_SWidth As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_SHeight As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_HeightRandom As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_HRandom As System.Windows.Controls.Slider
    
    ''' <summary>
    ''' If these radio buttons share a parent panel or GroupName, checking one unchecks the other. A
    ''' single switch then raises Checked on one button and Unchecked on the other, and handlers on
    ''' both run. The same applies to RB_Span with RB_Radius and to RB_Brick with RB_Stone.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Rounding As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Fase As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_Corner As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_GH As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_GH As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_GV As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_GV As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EdgeTL As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EdgeTR As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EdgeBL As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EdgeBR As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_Edge As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EdgeRandom As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_ERandom As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_HeightVar As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_UseLastHV As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_DoubleRow As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_EvenDist As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Overlap As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_DrawShad As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_OverlapX As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_OverlapX As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_OverlapY As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_OverlapY As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_UseSecCol As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_UseBorderStone As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_2Col As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_SecStone As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_SCnt As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_SecRow As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_RCnt As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents SP_RCnt As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_2CRCnt As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents ChB_Random As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_Occur As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_ArcDef As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Span As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_Span As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Span As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_Span As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Pitch As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_Pitch As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Radius As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_Radius As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_Rad As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Radius As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_InnerRad As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_InnerRad As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_OuterRad As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_OuterRad As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_Angle As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Angle As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_StartAngle As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_StartAngle As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_EndAngle As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TB_EndAngle As System.Windows.Controls.TextBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_DrawSide As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_DrawSmooth As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_ArcBound As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_noOuterShad As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_noInnerShad As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_AutoHeight As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_BrickType As System.Windows.Controls.StackPanel
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Brick As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents RB_Stone As System.Windows.Controls.RadioButton
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_CenterStone As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Chb_Wedge As System.Windows.Controls.CheckBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents CB_Arc_Preset As System.Windows.Controls.ComboBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_ArcType As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents CB_ArcType As System.Windows.Controls.ComboBox
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents TextureBorder As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Grd_Tex As System.Windows.Controls.Grid
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents SV_Tex As System.Windows.Controls.ScrollViewer
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Grid_Tex As System.Windows.Controls.Grid
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_TargTex As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_Ref As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Img_Meas As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_GroovetexName As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Label treats the first underscore in string Content as an access-key marker and hides it. A
    ''' file name such as wall_01.png shows as wall01.png, and a doubled underscore displays as one.
    ''' The same applies to Lbl_GroovetexName, Lbl_Coltex2Name, Lbl_Coltex3Name and Lbl_TextureName.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_ColtexName As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex2Name As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Coltex3Name As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_TargetWidth As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_TargetHeigth As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_TextureName As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_Scale As System.Windows.Controls.Label
    
    ''' <summary>
    ''' While the Expander is collapsed, its content is not laid out. ActualWidth and ActualHeight
    ''' of anything inside it read 0 until it has been expanded and measured.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Exp_Stack As System.Windows.Controls.Expander
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_ToggleHelp As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_OpenTemplate As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_SaveTemplate As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Save As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Clip As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_ExportSetting As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_ImportSetting As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_OtSetting As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Add As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Image2 As System.Windows.Controls.Image
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_TexCount As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Btn_Remove As System.Windows.Controls.Button
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Lbl_TexScale As System.Windows.Controls.Label
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Sld_TexScale As System.Windows.Controls.Slider
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Brd_Frame As System.Windows.Controls.Border
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend WithEvents Pnl_TexStack As System.Windows.Controls.StackPanel

End Class
End Namespace
