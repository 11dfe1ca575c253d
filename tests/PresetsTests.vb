Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports Brick
Imports Xunit

''' <summary>
''' Setting presets as LoadBaseSet, SaveSetting, FillSetting and LoadSetting keep them: a
''' Class_Settings_2 file (DataFolder\Settings.xml) whose settings hold the window values as brick
''' sets named after the controls. Base presets ship in src/Data/Settings.xml.
''' </summary>
Public Class PresetsTests

    Private Shared Function SrcDir() As String
        Dim dir As New DirectoryInfo(AppContext.BaseDirectory)
        While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "src", "Data", "Settings.xml"))
            dir = dir.Parent
        End While
        Return Path.Combine(dir.FullName, "src")
    End Function

    ''' <summary>
    ''' A preset saved by the user (made as SaveSetting makes it) and a base preset come back from
    ''' the file with their values by name and their kind, which LoadBaseSet filters on.
    ''' </summary>
    <Fact>
    Public Sub PresetsFile_KeepsValuesAndBaseKind()
        Dim Base As New Class_Setting_2("Running Bond", Nothing, True)
        Base.Add_BrickSet("TB_SHeight", "7")
        Dim Mine As New Class_Setting_2("Mine")
        Mine.Add_BrickSet("CB_Structure", "5")
        Mine.Add_BrickSet("ChB_DrawShad", "False")
        Mine.Add_BrickSet("Sld_CVGrade", 0.3.ToString(CultureInfo.InvariantCulture))
        Mine.Add_BrickSet("TB_SHeight", "12.5")
        Dim FileName As String = Path.GetTempFileName()
        Try
            Dim Presets As New Class_Settings_2 From {Base, Mine}
            Presets.XMLSerialize(FileName)

            Dim Back As Class_Settings_2 = Class_Settings_2.XMLDeserialize(FileName)
            Assert.Equal({"Mine"}, Back.Where(Function(s) Not s.IsBaseSetting).Select(Function(s) s.Name).ToArray())
            Assert.Equal({"Running Bond"}, Back.Where(Function(s) s.IsBaseSetting).Select(Function(s) s.Name).ToArray())
            Dim MineBack As Class_Setting_2 = Back.Single(Function(s) s.Name = "Mine")
            Assert.Equal("5", MineBack.Get_Value("CB_Structure"))
            Assert.False(CBool(MineBack.Get_Value("ChB_DrawShad")))
            Assert.Equal(0.3, Double.Parse(MineBack.Get_Value("Sld_CVGrade"), CultureInfo.InvariantCulture))
            Assert.Equal("12.5", MineBack.Get_Value("TB_SHeight"))
        Finally
            File.Delete(FileName)
        End Try
    End Sub

    ''' <summary>
    ''' Saving under a name that exists fills that preset again: its brick sets must be replaced,
    ''' because Get_Value takes the first set of a name, so appended values would never load.
    ''' </summary>
    <Fact>
    Public Sub SavingUnderAnExistingName_ReplacesItsValues()
        Dim FileName As String = Path.GetTempFileName()
        Try
            Dim Old As New Class_Setting_2("Mine")
            Old.Add_BrickSet("TB_SHeight", "7")
            Dim Saved As New Class_Settings_2 From {Old, New Class_Setting_2("Other")}
            Saved.XMLSerialize(FileName)

            Dim Presets As Class_Settings_2 = Class_Settings_2.XMLDeserialize(FileName)
            Dim Preset As Class_Setting_2 = Presets.First(Function(s) s.Name = "Mine")
            Dim Appended As New Class_Setting_2("Mine", New List(Of Class_BrickSet)(Preset.BrickSets))
            Appended.Add_BrickSet("TB_SHeight", "9")
            Assert.Equal("7", Appended.Get_Value("TB_SHeight"))

            Preset.BrickSets = New List(Of Class_BrickSet)
            Preset.Add_BrickSet("TB_SHeight", "9")
            Presets.XMLSerialize(FileName)

            Dim Back As Class_Settings_2 = Class_Settings_2.XMLDeserialize(FileName)
            Assert.Equal({"Mine", "Other"}, Back.Select(Function(s) s.Name).ToArray())
            Assert.Equal("9", Back(0).Get_Value("TB_SHeight"))
            Assert.Single(Back(0).BrickSets)
        Finally
            File.Delete(FileName)
        End Try
    End Sub

    ''' <summary>
    ''' The shipped presets are base presets with distinct names, and LoadSetting can put every
    ''' value back: each brick set names a control of the main window (FindName) and holds a value
    ''' of that control's kind. "Encadrement" is the slot-3 texture file, not a control.
    ''' </summary>
    <Fact>
    Public Sub ShippedPresets_AreBasePresetsOfWindowControls()
        Dim Presets As Class_Settings_2 = Class_Settings_2.XMLDeserialize(Path.Combine(SrcDir(), "Data", "Settings.xml"))
        Assert.NotEmpty(Presets)
        Assert.All(Presets, Sub(s) Assert.True(s.IsBaseSetting, s.Name))
        Assert.Equal(Presets.Count, Presets.Select(Function(s) s.Name).Distinct().Count())

        Dim Xaml As XDocument = XDocument.Load(Path.Combine(SrcDir(), "Brick", "MainWindow.xaml"))
        Dim Kinds As New Dictionary(Of String, String)
        For Each Element As XElement In Xaml.Descendants()
            Dim Name As XAttribute = Element.Attributes().FirstOrDefault(Function(a) a.Name.LocalName = "Name")
            If Name IsNot Nothing Then Kinds(Name.Value) = Element.Name.LocalName
        Next

        For Each Preset As Class_Setting_2 In Presets
            For Each BS As Class_BrickSet In Preset.BrickSets
                Dim SetName As String = BS.SetName
                Dim Value As String = BS.SetValue
                If SetName = "Encadrement" Then Continue For
                Assert.True(Kinds.ContainsKey(SetName), Preset.Name & ": no control " & SetName)
                Select Case Kinds(SetName)
                    Case "TextBox", "Slider"
                        Assert.True(Double.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing), SetName & " = " & Value)
                    Case "CheckBox", "RadioButton"
                        Assert.True(Boolean.TryParse(Value, Nothing), SetName & " = " & Value)
                    Case "ComboBox"
                        Assert.True(Integer.Parse(Value) >= 0, SetName & " = " & Value)
                    Case Else
                        Assert.Fail(SetName & " is a " & Kinds(SetName))
                End Select
            Next
        Next
    End Sub

End Class
