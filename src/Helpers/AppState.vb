Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Brick

Namespace Helpers

''' <summary>
''' State shared by the main window, its dialogs and the renderer.
''' </summary>
Partial Public Module AppState

    ''' <summary>
    ''' The running main window; OnWindowLoaded sets it, so it is Nothing while the XAML loads.
    ''' </summary>
    Public MainWindow As Window_Brick

    ''' <summary>
    ''' The saved user settings (My.Settings).
    ''' </summary>
    Friend ReadOnly Property SecStoneMemory As MySettings
        Get
            Return MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' The program's data folder, ending with a separator.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(AppContext.BaseDirectory, "Data") & Path.DirectorySeparatorChar

    ''' <summary>
    ''' Light direction in degrees, set by the illumination slider and by the renderer.
    ''' </summary>
    Public LightAngle As Short = 180

    ''' <summary>
    ''' One stone plus one joint, vertically (StoneStepHeight) and horizontally (StoneStepWidth).
    ''' </summary>
    Public StoneStepHeight As Double
    Public StoneStepWidth As Double

    ''' <summary>
    ''' The arc calculator: Calculate stores radius and angles, CalculateSize reads them back.
    ''' </summary>
    Public _ArcSegmentCalc As New Class_ArcSegmentCalc

    ''' <summary>
    ''' Structure kinds kept in the Tag of the CB_Structure items. CSTRUCT is the arc, whose outer
    ''' radius follows the inner radius and the stone width.
    ''' </summary>
    Public Class ConstructionType
        Public Const WALL As String = "WALL"
        Public Const CSTRUCT As String = "CSTRUCT"
    End Class

    ''' <summary>
    ''' An entry of CB_Structure: the definition and its construction type.
    ''' </summary>
    Public Class StructureItem
        Public Property [Structure] As Class_StructDefinition
        Public Property Tag As String

        Public Overrides Function ToString() As String
            Return [Structure].Name
        End Function
    End Class

    ''' <summary>
    ''' Edge previews shown in Img_Edge (blank placeholder art).
    ''' </summary>
    Public Img_Rounding As ImageSource
    Public Img_Fase As ImageSource

    Public Sub SwapImages(ByVal Target As Image, ByVal Source As ImageSource)
        Target.Source = Source
    End Sub

    ''' <summary>
    ''' Reads the structure definitions: one per line, "name|type|data" with data as
    ''' Class_StructDefinition reads it ("delta,a|b;delta,c"), so the data is all after the second "|".
    ''' </summary>
    Public Function ReadStructures(ByVal FileName As String) As List(Of StructureItem)
        Dim Items As New List(Of StructureItem)
        For Each Line As String In File.ReadAllLines(FileName)
            If Line.Trim = "" Or Line.StartsWith("#") Then Continue For
            Dim Parts() As String = Line.Split("|"c, 3)
            Items.Add(New StructureItem With {.Structure = New Class_StructDefinition(Parts(0), Parts(2)), .Tag = Parts(1)})
        Next
        Return Items
    End Function

    ''' <summary>
    ''' Fills the window's lists and puts back what SaveSettingsOnClosing stored.
    ''' </summary>
    Public Sub LoadMaterialHistory()
        Dim W As Window_Brick = MainWindow
        Dim S As MySettings = SecStoneMemory

        For Each Folder As String In {"Projects", "Templates", "Export"}
            Directory.CreateDirectory(DataFolder & Folder)
        Next

        FirstOpen = True
        InitValueSettings()
        Img_Rounding = New BitmapImage(New Uri("pack://application:,,,/Brick;component/Resources/Images/Blank.png"))
        Img_Fase = Img_Rounding

        For Each Item As StructureItem In ReadStructures(DataFolder & "Structures.txt")
            W.CB_Structure.Items.Add(Item)
        Next
        For Each Closure As Class_StructureRuns.WallClosure In [Enum].GetValues(GetType(Class_StructureRuns.WallClosure))
            W.CB_Closure.Items.Add(New ComboBoxItem With {.Content = If(Closure = Class_StructureRuns.WallClosure.Symetric, "Symmetrisch", Closure.ToString), .Tag = Closure})
        Next
        For Each Preset As String In {"0 3 1", "0 4 2", "0 6 3", "1 0 180", "1 30 150", "1 60 120"}
            W.CB_Arc_Preset.Items.Add(Preset)
        Next

        ' The mirror option comes before the structure, whose handler keeps it and shows it where
        ' it applies. The structure comes first: the size boxes' handlers read the selected structure.
        W.ChB_UseSecCol.IsChecked = S.mylastUse2Col
        W.CB_Structure.SelectedIndex = Math.Min(S.MylastStructIndex, W.CB_Structure.Items.Count - 1)
        SettingLoading = True
        _GroovePath = S.mylastGroovePath
        _GrooveTex = S.MylastGrooveTex
        _ColPath = S.MylastColPath1
        _ColTex1 = S.MylastColTex1
        _ColPath2 = S.mylastColPath2
        Texture2Path = S.mylastColTex2
        _ColPath3 = S.mylastColPath3
        _ColTex3 = S.mylastColTex3
        _SavePath = S.MylastSavePath
        DefaultDirectory = S.MyTexPath
        _ImportPath = S.myLastImportPath

        W.TB_SHeight.Text = S.MylastBrickHeight
        W.TB_SWidth.Text = S.MylastBrickWidth
        W.TB_Corner.Text = S.MylastCorner
        W.TB_GH.Text = S.MylastGrooveHeight
        W.TB_GV.Text = S.MylastGrooveWidth
        W.TB_ShadWidth.Text = S.MylastShadowWidth
        W.TB_TH.Text = S.MylastTargetHeight
        W.TB_TW.Text = S.MylastTargetWidth
        W.TB_OverlapX.Text = S.mylastOverlapX
        W.TB_OverlapY.Text = S.mylastOverlapY
        W.TB_Pitch.Text = S.mylastpitch
        W.TB_Span.Text = S.mylastspan
        W.TB_InnerRad.Text = S.mylastInnerRad
        W.TB_OuterRad.Text = S.mylastOuterRad
        W.TB_StartAngle.Text = S.mylastStartAngle
        W.TB_EndAngle.Text = S.mylastEndAngle
        W.TB_SCnt.Text = S.mylastSCnt
        W.TB_RCnt.Text = S.mylastRCnt
        W.TB_2CRCnt.Text = S.mylast2CCount

        W.ChB_HeightRandom.IsChecked = S.mylastheightrandom
        W.Sld_HRandom.Value = S.mylastHRFactor
        W.Sld_Scale.Value = S.MylastScale
        W.Sld_LightAlpha.Value = S.MylastLAlpha
        W.Sld_ShadAlpha.Value = S.mylastSAlpha
        W.Sld_Ilum.Value = S.mylastilumination
        W.RB_Span.IsChecked = S.mylastSpanCalc
        W.RB_Radius.IsChecked = Not S.mylastSpanCalc
        W.RB_Fase.IsChecked = S.mylastIsFase
        W.RB_Rounding.IsChecked = S.mylastIsRound
        W.ChB_VariateContour.IsChecked = S.mylastVarContour
        W.Sld_CVGrade.Value = S.mylastCVGrade
        W.ChB_HeightVar.IsChecked = S.mylastHeightVar
        W.ChB_DoubleRow.IsChecked = S.mylastDoubleRow
        W.ChB_EvenDist.IsChecked = S.mylastEvenDist
        W.ChB_DrawShad.IsChecked = S.mylastDrawShad
        W.Chb_ArcBound.IsChecked = S.mylastArchBound
        W.Chb_DrawSide.IsChecked = S.mydrawsides
        W.Chb_DrawSmooth.IsChecked = S.mylastDrawSmooth
        W.Chb_noInnerShad.IsChecked = S.mylastnoinnershad
        W.Chb_noOuterShad.IsChecked = S.mylastnooutershad
        W.Chb_CenterStone.IsChecked = S.mylastHasCenterStone
        W.Chb_AutoHeight.IsChecked = S.mylastAutoHeight
        W.RB_Brick.IsChecked = S.mylastIsBrick
        W.RB_Stone.IsChecked = S.mylastIsStone
        W.ChB_EdgeTL.IsChecked = S.mylastTL
        W.ChB_EdgeTR.IsChecked = S.mylastTR
        W.ChB_EdgeBL.IsChecked = S.mylastBL
        W.ChB_EdgeBR.IsChecked = S.mylastBR
        W.ChB_EdgeRandom.IsChecked = S.mylastedgerandom
        W.Sld_ERandom.Value = S.mylastERFactor
        W.Chb_Wedge.IsChecked = S.mylastIsWedge
        For Each Item As ComboBoxItem In W.CB_ArcType.Items
            If CStr(Item.Content) = S.mylastArcType Then W.CB_ArcType.SelectedItem = Item
        Next
        W.ChB_UseBorderStone.IsChecked = S.mylastUseBorderStone
        W.ChB_SecRow.IsChecked = S.mylastModRow
        W.ChB_SecStone.IsChecked = S.mylastModStone
        W.ChB_Random.IsChecked = S.mylastRandom
        W.Sld_Occur.Value = S.mylastOccurence
        W.Chb_ShowToolTip.IsChecked = S.mylastshowtooltips
        W.ChB_AutoStack.IsChecked = S.mylastAutoStack
        W.Chb_LoadBaseSets.IsChecked = S.mylastLoadBaseSet
        For Each Item As ComboBoxItem In W.CB_Closure.Items
            If CStr(Item.Content) = S.mylastClosure Then W.CB_Closure.SelectedItem = Item
        Next
        ProjectAct = S.myLastProject
        LastPictureName = S.myLastTexture
        W.Sld_StackCount.Value = S.myLastStackCnt
        W.ChB_ShowRef.IsChecked = S.mylastShowRef
        W.Sld_Variance.Value = (1 - S.mylastVariance) * 100
        SettingLoading = False

        LoadBaseSet()
        FirstOpen = False
    End Sub

    ''' <summary>
    ''' Runs after the closing window has saved the settings: the program ends with the main window.
    ''' </summary>
    Public Sub AfterSettingsSaved()
        System.Windows.Application.Current.Shutdown()
    End Sub

End Module

End Namespace
