Imports System.IO
Imports Brick
Imports Xunit

Public Class SettingsTests

    <Fact>
    Public Sub SettingsSurviveTheXmlRoundTrip()
        Dim Setting As New Class_Setting_2("Wall", New List(Of Class_BrickSet) From {New Class_BrickSet("TB_SHeight", "7.5")})
        Setting.Project = "House"
        Setting.Add_BrickSet("CB_Closure", "Symmetrisch")
        Setting.HeightVariations = New List(Of Double) From {1.5, 2}
        Dim Settings As New Class_Settings_2 From {Setting}
        Dim FileName As String = Path.GetTempFileName()
        Try
            Settings.XMLSerialize(FileName)
            Dim Back As Class_Setting_2 = Class_Settings_2.XMLDeserialize(FileName).Single()
            Assert.Equal("House", Back.Project)
            Assert.Equal("Wall", Back.Name)
            Assert.Equal("7.5", Back.Get_Value("TB_SHeight"))
            Assert.Equal("Symmetrisch", Back.Get_Value("CB_Closure"))
            Assert.Equal(New List(Of Double) From {1.5, 2}, Back.HeightVariations)
            Assert.Equal("0", Back.Get_Value("Missing"))
        Finally
            File.Delete(FileName)
        End Try
    End Sub

End Class
