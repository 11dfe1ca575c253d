Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Brick

Namespace Helpers
Partial Public Module AppState

    ''' <summary>
    ''' Set while CB_Setting is filled, so OnSettingSelectionChanged loads no preset then.
    ''' </summary>
    Public FirstOpen As Boolean

    ''' <summary>
    ''' Set while a preset name is edited in CB_Setting (Btn_SaveSetting and Btn_Cancel shown). A
    ''' preset chosen or matched by typing then loads nothing, so the values to save stay.
    ''' </summary>
    Public IsEditingSetting As Boolean

    ''' <summary>
    ''' Set while a setting is written into the window; handlers that would overwrite loaded values
    ''' stay out.
    ''' </summary>
    Public SettingLoading As Boolean

    ''' <summary>
    ''' The presets file (Class_Settings_2 XML): the base presets ship in it, the user's are saved
    ''' into it.
    ''' </summary>
    Public ReadOnly Property PresetFile As String
        Get
            Return DataFolder & "Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' The window values a setting holds, each as a brick set named after its control. The order
    ''' is the load order: lists, then options, sliders and last the number boxes, so the handlers
    ''' of the earlier ones do not overwrite the boxes.
    ''' </summary>
    Private ReadOnly SettingValueNames As String() = {
        "CB_Structure", "CB_Closure", "CB_ArcType",
        "RB_Rounding", "RB_Fase", "RB_Span", "RB_Radius", "RB_Brick", "RB_Stone",
        "ChB_HeightRandom", "ChB_VariateContour", "ChB_EdgeTL", "ChB_EdgeTR", "ChB_EdgeBL", "ChB_EdgeBR", "ChB_EdgeRandom",
        "ChB_HeightVar", "ChB_DoubleRow", "ChB_EvenDist", "ChB_DrawShad", "ChB_UseSecCol", "ChB_UseBorderStone",
        "ChB_Random", "ChB_SecStone", "ChB_SecRow", "Chb_DrawSide", "Chb_DrawSmooth", "Chb_ArcBound",
        "Chb_noOuterShad", "Chb_noInnerShad", "Chb_AutoHeight", "Chb_CenterStone", "Chb_Wedge",
        "Sld_Scale", "Sld_LightAlpha", "Sld_ShadAlpha", "Sld_Ilum", "Sld_CVGrade", "Sld_Variance", "Sld_HRandom", "Sld_ERandom", "Sld_Occur",
        "TB_SHeight", "TB_SWidth", "TB_GH", "TB_GV", "TB_Corner", "TB_ShadWidth", "TB_TW", "TB_TH", "TB_OverlapX", "TB_OverlapY",
        "TB_SCnt", "TB_RCnt", "TB_2CRCnt", "TB_Pitch", "TB_Span", "TB_InnerRad", "TB_OuterRad", "TB_StartAngle", "TB_EndAngle"}

    ''' <summary>
    ''' Writes a setting's brick sets into the window controls of the same names. A picture's
    ''' setting (fromPicture) also brings back its textures and height variations; a preset chosen
    ''' in CB_Setting only the values, and nothing while its name is edited.
    ''' </summary>
    Public Sub LoadSetting(ByVal setting As Class_Setting_2, ByVal fromPicture As Boolean)
        If setting Is Nothing Then Exit Sub
        If IsEditingSetting And Not fromPicture Then Exit Sub

        SettingLoading = True
        Try
            ' The textures come first: they set the size limits the loaded boxes are checked against.
            If fromPicture Then
                LoadSettingTexture(TextureSlot.Groove, setting.GrooveTexturePath)
                LoadSettingTexture(TextureSlot.Color1, setting.StructureTexturePath)
                LoadSettingTexture(TextureSlot.Color2, setting.StructureTexturePath2)
                LoadSettingTexture(TextureSlot.Color3, setting.Get_Value("Encadrement"))
                If setting.HeightVariations IsNot Nothing Then DefaultVariations = New List(Of Double)(setting.HeightVariations)
            End If

            If setting.BrickSets IsNot Nothing Then
                For Each BS As Class_BrickSet In setting.BrickSets
                    Dim Control As Object = MainWindow.FindName(BS.SetName)
                    Dim Value As String = BS.SetValue
                    If TypeOf Control Is TextBox Then
                        CType(Control, TextBox).Text = Value
                    ElseIf TypeOf Control Is ToggleButton Then
                        CType(Control, ToggleButton).IsChecked = CBool(Value)
                    ElseIf TypeOf Control Is Slider Then
                        CType(Control, Slider).Value = Double.Parse(Value, CultureInfo.InvariantCulture)
                    ElseIf TypeOf Control Is ComboBox Then
                        CType(Control, ComboBox).SelectedIndex = CInt(Value)
                    End If
                Next
            End If
        Finally
            SettingLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' A slot keeps its texture when the setting names no file that exists.
    ''' </summary>
    Private Sub LoadSettingTexture(ByVal Slot As TextureSlot, ByVal FileName As String)
        If File.Exists(FileName) Then LoadTexture(Slot, FileName)
    End Sub

    ''' <summary>
    ''' Copies the window values into the setting (a new one when Nothing) and returns it. Its brick
    ''' sets are replaced, so a setting filled again holds each name once. The texture paths are
    ''' the files of the four slots ("Encadrement" is slot 3). Name, Project and height variations
    ''' stay as they are.
    ''' </summary>
    Public Function FillSetting(ByVal setting As Class_Setting_2) As Class_Setting_2
        If setting Is Nothing Then setting = New Class_Setting_2()

        setting.BrickSets = New List(Of Class_BrickSet)
        For Each Name As String In SettingValueNames
            Dim Control As Object = MainWindow.FindName(Name)
            Dim Value As String = ""
            If TypeOf Control Is TextBox Then
                Value = CType(Control, TextBox).Text
            ElseIf TypeOf Control Is ToggleButton Then
                Value = CStr(CType(Control, ToggleButton).IsChecked = True)
            ElseIf TypeOf Control Is Slider Then
                Value = CType(Control, Slider).Value.ToString(CultureInfo.InvariantCulture)
            ElseIf TypeOf Control Is ComboBox Then
                Value = CStr(CType(Control, ComboBox).SelectedIndex)
            End If
            setting.Add_BrickSet(Name, Value)
        Next

        setting.GrooveTexturePath = _GrooveTex
        setting.StructureTexturePath = _ColTex1
        setting.StructureTexturePath2 = Texture2Path
        setting.Add_BrickSet("Encadrement", _ColTex3)

        Return setting
    End Function

    ''' <summary>
    ''' Fills CB_Setting from the presets file: the user's presets, and the base presets too while
    ''' Chb_LoadBaseSets is checked. Nothing is selected afterwards.
    ''' </summary>
    Public Sub LoadBaseSet()
        Dim Box As ComboBox = MainWindow.CB_Setting
        Box.DisplayMemberPath = "Name"
        Box.Items.Clear()
        For Each Setting As Class_Setting_2 In ReadPresets()
            If Not Setting.IsBaseSetting Or MainWindow.Chb_LoadBaseSets.IsChecked = True Then Box.Items.Add(Setting)
        Next
    End Sub

    ''' <summary>
    ''' Saves the window values as the preset named in CB_Setting (an existing preset of that name is
    ''' overwritten) into the presets file, then leaves editing and shows the saved preset. Without a
    ''' name it does nothing and editing goes on.
    ''' </summary>
    Public Sub SaveSetting()
        Dim Name As String = MainWindow.CB_Setting.Text.Trim
        If Name = "" Then Exit Sub

        Dim Presets As Class_Settings_2 = ReadPresets()
        Dim Preset As Class_Setting_2 = Nothing
        For Each Setting As Class_Setting_2 In Presets
            If Setting.Name = Name Then
                Preset = Setting
                Exit For
            End If
        Next
        If Preset Is Nothing Then
            Preset = New Class_Setting_2(Name)
            Presets.Add(Preset)
        End If
        FillSetting(Preset)
        Presets.XMLSerialize(PresetFile)

        IsEditingSetting = False
        MainWindow.Btn_Cancel.Visibility = Visibility.Collapsed
        MainWindow.Btn_SaveSetting.Visibility = Visibility.Collapsed
        MainWindow.CB_Setting.IsEditable = False

        FirstOpen = True
        LoadBaseSet()
        For Each Setting As Class_Setting_2 In MainWindow.CB_Setting.Items
            If Setting.Name = Name Then MainWindow.CB_Setting.SelectedItem = Setting
        Next
        FirstOpen = False
    End Sub

    ''' <summary>
    ''' The presets of the presets file; none when there is no file.
    ''' </summary>
    Private Function ReadPresets() As Class_Settings_2
        If File.Exists(PresetFile) Then Return Class_Settings_2.XMLDeserialize(PresetFile)
        Return New Class_Settings_2()
    End Function

End Module
End Namespace
