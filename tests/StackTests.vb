Imports System.IO
Imports System.Linq
Imports Brick
Imports Xunit

''' <summary>
''' The templates file (Class_Settings_2 with projects and names) as SaveTemplate and
''' Window_OpenPFile use it. The stack and the name rules live in AppState, which needs WPF at
''' run time (its WPF-typed fields), so they are not tested here.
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

End Class
