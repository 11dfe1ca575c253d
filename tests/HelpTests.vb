Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The shipped help data (src/Data/Help.xml and src/Data/Documents). Class_Helps needs WPF at run
''' time (its items build WPF converters), so the file is read here as the XML that its
''' XmlSerializer reads.
''' </summary>
Public Class HelpTests

    Private Shared Function DataDir() As String
        Dim dir As New DirectoryInfo(AppContext.BaseDirectory)
        While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "src", "Data", "Help.xml"))
            dir = dir.Parent
        End While
        Return Path.Combine(dir.FullName, "src", "Data")
    End Function

    Private Shared Function Items() As List(Of XElement)
        Dim doc As XDocument = XDocument.Load(Path.Combine(DataDir(), "Help.xml"))
        Assert.Equal("ArrayOfClass_HelpItem", doc.Root.Name.LocalName)
        Return doc.Root.Elements("Class_HelpItem").ToList()
    End Function

    ''' <summary>
    ''' HelpWindow shows root items (ParentId 0) and recurses into children by Id: every item must
    ''' reach a root without a loop, and its weight and colour must be ones WPF converts.
    ''' </summary>
    <Fact>
    Public Sub TopicTree_EveryTopicReachesARoot()
        Dim list = Items()
        Assert.NotEmpty(list)
        Dim parents = list.ToDictionary(Function(x) CInt(x.Element("Id").Value), Function(x) CInt(x.Element("ParentId").Value))
        Assert.DoesNotContain(0, parents.Keys)
        For Each id In parents.Keys
            Dim current = id
            Dim steps = 0
            While current <> 0
                Assert.True(parents.ContainsKey(current), "topic " & id & " has a missing parent " & current)
                current = parents(current)
                steps += 1
                Assert.True(steps <= parents.Count, "topic " & id & " is in a parent loop")
            End While
        Next
        For Each item In list
            Assert.NotEqual("", item.Element("Text").Value)
            Assert.NotEqual("", item.Element("FontWeightStr").Value)
            Assert.Matches("^#[0-9A-Fa-f]{8}$", item.Element("ForegroundCStr").Value)
        Next
    End Sub

    ''' <summary>
    ''' Each topic's page is opened from the data folder's Documents folder by its file name.
    ''' </summary>
    <Fact>
    Public Sub EveryTopicHasItsDocument()
        For Each item In Items()
            Dim name = item.Element("FileName").Value
            Assert.True(File.Exists(Path.Combine(DataDir(), "Documents", name)), "missing page " & name)
        Next
    End Sub

End Class
