' Keeps the settings as a list of Class_Setting_2 and saves the whole list to, or loads it from,
' XML files or streams with XmlSerializer. Both XMLDeserialize overloads are shared and return a
' new list rather than filling an existing one. BasePath is not written to the XML, because
' XmlSerializer stores only the items of a collection type, so it must be set again after loading.
Imports System.Xml.Serialization
Imports Ceashakr
Imports System.IO

Namespace Brick
<Serializable()> _
Public Class Class_Settings_2
    Inherits List(Of Class_Setting_2)

    Public Sub New()
    End Sub

    Public Sub New(ByVal collection As ICollection(Of Class_Setting_2), Optional ByVal BasePath As String = "")
        MyBase.New(collection)
        m_BasePath = BasePath
    End Sub

    Public Sub XMLSerialize(ByVal Path As String)
        Dim serializer As New XmlSerializer(GetType(Class_Settings_2))
        ' Passing False overwrites any existing file at Path instead of appending to it.
        Dim writer As New StreamWriter(Path, False)
        serializer.Serialize(writer, Me)
        writer.Flush()
        writer.Close()
        writer.Dispose()

        serializer = Nothing
    End Sub

    Public Shared Function XMLDeserialize(ByVal Path As String) As Class_Settings_2
        Dim serializer As New XmlSerializer(GetType(Class_Settings_2))
        Using reader As New StreamReader(Path)
            Dim Obj As Class_Settings_2 = CType(serializer.Deserialize(reader), Class_Settings_2)
            Return Obj
        End Using
    End Function

    ''' <summary>
    ''' Neither the reader nor Stream is closed here, so the caller keeps ownership of Stream and
    ''' must dispose it.
    ''' </summary>
    Public Shared Function XMLDeserialize(ByVal Stream As Stream) As Class_Settings_2
        Dim serializer As New XmlSerializer(GetType(Class_Settings_2))
        Dim reader As New StreamReader(Stream)
        Dim Obj As Class_Settings_2 = CType(serializer.Deserialize(reader), Class_Settings_2)
        Return Obj
    End Function

    Private m_BasePath As String
    ''' <summary>
    ''' Base path for texture path
    ''' </summary>
    Public Property BasePath() As String
        Get
            Return m_BasePath
        End Get
        Set(ByVal value As String)
            m_BasePath = value
        End Set
    End Property


End Class
End Namespace
