' Holds all short-help entries as a list, saves them to and loads them from XML with
' XmlSerializer, and finds the entry that belongs to an object name. FilePath is only kept in
' memory, because XmlSerializer stores just the items of a collection type.
Imports System.Xml.Serialization
Imports Ceashakr

Namespace Brick
Public Class Class_Shorthelps
    Inherits List(Of Class_Shorthelp)

    Public Sub New()

    End Sub

    Public Sub New(ByVal collection As System.Collections.Generic.ICollection(Of Class_Shorthelp), Optional ByVal FilePath As String = "")
        MyBase.New(collection)
        m_FilePath = FilePath
    End Sub

    Public Sub XMLSerialize(ByVal Path As String)
        Dim serial As New XmlSerializer(GetType(Class_Shorthelps))
        ' The StreamWriter is opened without an append flag, so an existing file at Path is
        ' overwritten.
        Dim write As New IO.StreamWriter(Path)
        serial.Serialize(write, Me)
        write.Flush()
        write.Close()
    End Sub

    Public Shared Function XMLDeserialize(ByVal Path As String) As Class_Shorthelps
        Dim serial As New XmlSerializer(GetType(Class_Shorthelps))
        Using read As New IO.StreamReader(Path)
            ' Deserialize returns Object, so this Return depends on an implicit conversion to
            ' Class_Shorthelps.
            Return serial.Deserialize(read)
        End Using
    End Function

    ''' <summary>
    ''' LCase makes the name match case-insensitive, so "button1" finds an entry whose Obj is
    ''' "Button1". The flag is needed because a For Each loop that finds nothing leaves res pointing
    ''' at the last element, not Nothing.
    ''' </summary>
    Public Function Get_Shorthelp(ByVal objname As String) As Class_Shorthelp
        Dim res As Class_Shorthelp = Nothing
        Dim ShorthelpExists As Boolean = False
        For Each res In Me
            If LCase(res.Obj) = LCase(objname) Then
                ShorthelpExists = True
                Exit For
            End If
        Next
        If ShorthelpExists Then Return res
        Return Nothing
    End Function

    Private m_FilePath As String
    Public Property FilePath() As String
        Get
            Return m_FilePath
        End Get
        Set(ByVal value As String)
            m_FilePath = value
        End Set
    End Property

End Class
End Namespace
