' Holds help entries that form a tree through ParentId and can be saved to and loaded from XML.
' Each Class_HelpItem stores its colour and font weight as strings so they serialize as plain
' text, and turns them into WPF brush and weight objects only when read. Class_Helps is a list of
' these items: it looks them up by text or Id, finds the children of a parent, and writes or reads
' the whole list with XmlSerializer.
Imports System.Xml.Serialization
Imports System.Windows.Media
Imports System.Collections.Generic
Imports System.IO

Namespace Brick
Public Class Class_HelpItem
    Private HelpText As String
    Private ForegroundCl As String
    Private FileNm As String
    Private Identifier As Int16
    Private ParentHelpId As Int16
    Private FontWeight_ As String
    ''' <summary>
    ''' Shared by the read-only properties below to turn the stored strings into WPF values on each
    ''' read.
    ''' </summary>
    Private _ColorConverter As New System.Windows.Media.ColorConverter
    Private _FontWeightConverter As New System.Windows.FontWeightConverter
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Foreground defaults to opaque black in ARGB form. An empty FontWeight is read back as
    ''' Normal, and ParentId 0 marks an item with no parent.
    ''' </summary>
    Public Sub New(ByVal Id As Int16, ByVal Text As String, ByVal FileName As String, Optional ParentId As Int16 = 0, Optional ByVal Foreground As String = "#FF000000", Optional ByVal FontWeight As String = "")
        Identifier = Id
        HelpText = Text
        FileNm = FileName
        ParentHelpId = ParentId
        ForegroundCl = Foreground
        FontWeight_ = FontWeight
    End Sub
    Public Property Id As Int16
        Get
            Return Identifier
        End Get
        Set(ByVal value As Int16)
            Identifier = value
        End Set
    End Property
    Public Property ParentId As Int16
        Get
            Return ParentHelpId
        End Get
        Set(ByVal value As Int16)
            ParentHelpId = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return HelpText
        End Get
        Set(ByVal value As String)
            HelpText = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return FileNm
        End Get
        Set(ByVal value As String)
            FileNm = value
        End Set
    End Property
    Public Property ForegroundCStr As String
        Get
            Return ForegroundCl
        End Get
        Set(ByVal value As String)
            ForegroundCl = value
        End Set
    End Property
    Public ReadOnly Property Foreground As System.Windows.Media.SolidColorBrush
        Get
            ' A new brush is built on every read. A string the ColorConverter cannot parse throws
            ' here, not when the value is set.
            Return New System.Windows.Media.SolidColorBrush(CType(_ColorConverter.ConvertFrom(ForegroundCl), System.Windows.Media.Color))
        End Get
    End Property
    Public Property FontWeightStr As String
        Get
            Return FontWeight_
        End Get
        Set(ByVal value As String)
            FontWeight_ = value
        End Set
    End Property
    Public ReadOnly Property FontWeight As System.Windows.FontWeight
        Get
            ' Covers both Nothing and "", which are the constructor default and also what an item
            ' loaded without this value holds.
            If String.IsNullOrEmpty(FontWeight_) Then Return System.Windows.FontWeights.Normal
            Return CType(_FontWeightConverter.ConvertFrom(FontWeight_), System.Windows.FontWeight)
        End Get
    End Property
End Class
Public Class Class_Helps
    Inherits List(Of Class_HelpItem)
    Private FPath As String
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to rebuild the list in XMLDeserialize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal collection As System.Collections.Generic.ICollection(Of Class_HelpItem), ByVal FilePath As String)
        MyBase.New(collection)
        FPath = FilePath
    End Sub

    Public Sub XMLSerialize(ByVal Path As String)
        ' Because the type is a collection, XmlSerializer writes only the items, so FilePath is
        ' not stored. Only the read/write properties of each item are written, which is why colour
        ' and weight are saved in their string forms.
        Dim x As New XmlSerializer(GetType(Class_Helps))
        Dim writer As New StreamWriter(Path)
        x.Serialize(writer, Me)
        writer.Flush()
        writer.Close()
    End Sub

    Public Shared Function XMLDeserialize(ByVal Path As String) As Class_Helps
        Dim x As New XmlSerializer(GetType(Class_Helps))
        ' Using closes the reader even when Deserialize throws on malformed XML.
        Using reader As New StreamReader(Path)
            Return CType(x.Deserialize(reader), Class_Helps)
        End Using
    End Function
    Public Property FilePath() As String
        Get
            Return FPath
        End Get
        Set(ByVal value As String)
            FPath = value
        End Set
    End Property
    Public Function Get_HelpItem(ByVal Text As String) As Class_HelpItem
        Dim HelpItem As Class_HelpItem = Nothing
        Dim HelpItemExists As Boolean = False
        ' Linear scan that returns the first item whose Text matches exactly (case-sensitive). Any
        ' duplicates after it are never returned.
        For Each HelpItem In Me
            If HelpItem.Text = Text Then
                HelpItemExists = True
                Exit For
            End If
        Next
        ' The flag is needed because the loop variable still holds the last item after a full scan
        ' that found no match. Returning it then would give a wrong item instead of Nothing.
        If HelpItemExists Then
            Return HelpItem
        Else
            Return Nothing
        End If
    End Function
    Public Function Get_HelpItem(ByVal Id As Int16) As Class_HelpItem
        Dim HelpItem As Class_HelpItem = Nothing
        Dim HelpItemExists As Boolean = False
        ' Same first-match scan as the text overload, but by Id. Nothing means no item has that
        ' Id.
        For Each HelpItem In Me
            If HelpItem.Id = Id Then
                HelpItemExists = True
                Exit For
            End If
        Next
        If HelpItemExists Then
            Return HelpItem
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the direct children in list order, not the deeper levels. Passing 0 gives the
    ''' top-level items, and the result is an empty list, never Nothing, when nothing matches.
    ''' </summary>
    Public Function Get_SubHelpItems(ByVal ParentId As Int16) As List(Of Class_HelpItem)
        Dim HelpItems As New List(Of Class_HelpItem)
        Dim HelpItem As Class_HelpItem
        Dim HelpItemExists As Boolean = False
        For Each HelpItem In Me
            If HelpItem.ParentId = ParentId Then
                HelpItems.Add(HelpItem)
            End If
        Next
        Return HelpItems
    End Function
End Class
End Namespace
