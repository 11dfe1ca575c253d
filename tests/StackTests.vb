Imports System.IO
Imports System.Linq
Imports Brick
Imports Helpers
Imports Xunit

''' <summary>
''' The templates file (Class_Settings_2 with projects and names) as SaveCurrentSetting and
''' Window_OpenPFile use it, and the name rules of the template dialogs.
''' </summary>
Public Class StackTests

    Private Shared Function Template(project As String, name As String) As Class_Setting_2
        Dim s As New Class_Setting_2(name)
        s.Project = project
        s.Add_BrickSet("TB_SHeight", "7")
        Return s
    End Function

    ''' <summary>
    ''' Deleting or renaming a template rewrites the file from the shorter list: the file must hold
    ''' exactly the remaining templates, each still under its project.
    ''' </summary>
    <Fact>
    Public Sub TemplatesFile_RewrittenAfterDelete_KeepsOnlyTheRest()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Dim list As New Class_Settings_2()
            list.Add(Template("Walls", "Red"))
            list.Add(Template("Walls", "A long template name that makes the first file longer"))
            list.Add(Template("Arches", "Gate"))
            list.XMLSerialize(path)

            list = Class_Settings_2.XMLDeserialize(path)
            list.Remove(list.First(Function(s) s.Project = "Walls" And s.Name.StartsWith("A long")))
            list.XMLSerialize(path)

            Dim back = Class_Settings_2.XMLDeserialize(path)
            Assert.Equal({"Walls|Red", "Arches|Gate"}, back.Select(Function(s) s.Project & "|" & s.Name).ToArray())
            Assert.Equal("7", back(0).Get_Value("TB_SHeight"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' SaveCurrentSetting lists projects from SettingList and then writes it over file_2, so
    ''' SettingList must hold the templates already in the file before any template was opened.
    ''' </summary>
    <Fact>
    Public Sub SettingList_FirstUse_ReadsTheTemplatesFile()
        Dim existed As Boolean = File.Exists(AppState.file_2)
        Directory.CreateDirectory(AppState.DataFolder)
        If Not existed Then
            Dim list As New Class_Settings_2()
            list.Add(Template("Walls", "Red"))
            list.XMLSerialize(AppState.file_2)
        End If
        Try
            Dim expected = Class_Settings_2.XMLDeserialize(AppState.file_2).Select(Function(s) s.Project & "|" & s.Name).ToArray()
            Assert.NotEmpty(expected)
            Assert.Equal(expected, AppState.SettingList.Select(Function(s) s.Project & "|" & s.Name).ToArray())
        Finally
            If Not existed Then File.Delete(AppState.file_2)
        End Try
    End Sub

    ''' <summary>
    ''' Window_OpenPFile lists a project's templates sorted by ProjectSortItem: by name, ignoring
    ''' case.
    ''' </summary>
    <Fact>
    Public Sub ProjectSortItem_SortsByNameIgnoringCase()
        Dim files As New List(Of Class_Setting_2) From {Template("P", "beta"), Template("P", "Gamma"), Template("P", "Alpha")}
        files.Sort(AddressOf AppState.ProjectSortItem)
        Assert.Equal({"Alpha", "beta", "Gamma"}, files.Select(Function(s) s.Name).ToArray())
    End Sub

    ''' <summary>
    ''' A typed project or template name becomes a folder or file name: characters Windows
    ''' forbids there and outer spaces go.
    ''' </summary>
    <Fact>
    Public Sub Formate_RemovesForbiddenCharactersAndOuterSpaces()
        Assert.Equal("Walls old", AppState.Formate("  Wal\ls/ <old>:*?""|  "))
    End Sub

    ''' <summary>
    ''' A rename is cancelled (Nothing) when the input box was cancelled (""); a name is kept as
    ''' Formate leaves it.
    ''' </summary>
    <Fact>
    Public Sub FileNameCheck_NothingForACancelledInput()
        Assert.Null(AppState.FileNameCheck(""))
        Assert.Equal("Red", AppState.FileNameCheck(" Red "))
    End Sub

    ''' <summary>
    ''' The stack keeps at most StackCount pictures, newest first: a new one pushes the oldest
    ''' out, and lowering the count drops the oldest.
    ''' </summary>
    <Fact>
    Public Sub FIFOPictures_DropsTheOldest()
        Dim first As New Picture(), second As New Picture(), third As New Picture()
        Dim stack As New Class_FIFOPictures(2)
        stack.Add(first)
        stack.Add(second)
        stack.Add(third)
        Assert.Equal({third, second}, stack.ToArray())
        stack.StackCount = 1
        Assert.Equal({third}, stack.ToArray())
    End Sub

End Class
