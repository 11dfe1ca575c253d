' Holds one named brick setting: up to three texture paths, an optional list of height variations,
' a project name, a base-setting flag and a list of Class_BrickSet entries that is read by name
' through Get_Value. The setting is marked Serializable, and Class_Settings_2 writes lists of it
' to XML, which relies on the public parameterless constructor. Which constructor runs decides the
' initial state: the name-and-brick-set constructor sets DoWriteOnly, while the texture
' constructor leaves it False and leaves the brick-set list Nothing.
Namespace Brick
<Serializable()> _
Public Class Class_Setting_2
    ''' <summary>
    ''' Setting Namse
    ''' </summary>
    Private m_Name As String
    Private m_StructureTexturePath As String
    Private m_GrooveTexturePath As String
    Private m_StructureTexturePath2 As String

    ''' <summary>
    ''' Only the name-and-brick-set constructor sets this to True. The property has no setter, so
    ''' XmlSerializer does not store it, and a setting loaded from XML always reads False.
    ''' </summary>
    Private m_DoWriteOnly As Boolean = False


    ''' <summary>
    ''' Height Variations
    ''' </summary>
    Private m_HeightVariations As List(Of Double)

    ''' <summary>
    ''' Leaves every field at its default: the flags are False and the strings and lists are
    ''' Nothing. XmlSerializer needs this constructor to rebuild settings that Class_Settings_2
    ''' loads.
    ''' </summary>
    Public Sub New()


    End Sub

    ''' <summary>
    ''' BS is stored by reference, not copied, so the caller's list and this setting share the same
    ''' items. When BS is Nothing, the list stays Nothing until Add_BrickSet creates one.
    ''' </summary>
    Public Sub New(ByVal Name As String, Optional ByVal BS As List(Of Class_BrickSet) = Nothing, Optional ByVal IsBaseSetting As Boolean = False)
        m_Name = Name
        m_DoWriteOnly = True
        m_BrickSets = BS
        m_IsBaseSetting = IsBaseSetting
    End Sub

    ''' <summary>
    ''' The second structure texture path defaults to an empty string. BrickSets and
    ''' HeightVariations stay Nothing here.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal StructTexturePath As String, ByVal GrooveTexturePath As String, Optional ByVal StructureTexturePath2 As String = "")
        m_Name = Name
        m_StructureTexturePath = StructTexturePath
        m_GrooveTexturePath = GrooveTexturePath
        m_StructureTexturePath2 = StructureTexturePath2
    End Sub

    Public Sub Add_BrickSet(ByVal BS As Class_BrickSet)
        ' Creates the list on first use, so settings built with the texture constructor, or with
        ' Nothing for BS, can still take brick sets.
        If m_BrickSets Is Nothing Then m_BrickSets = New List(Of Class_BrickSet)
        m_BrickSets.Add(BS)
    End Sub

    Public Sub Add_BrickSet(ByVal name As String, ByVal value As String)
        If m_BrickSets Is Nothing Then m_BrickSets = New List(Of Class_BrickSet)
        m_BrickSets.Add(New Class_BrickSet(name, value))
    End Sub

    ''' <summary>
    ''' BrickSet List
    ''' </summary>
    Private m_BrickSets As List(Of Class_BrickSet)
    Public Property BrickSets() As List(Of Class_BrickSet)
        Get
            Return m_BrickSets
        End Get
        Set(ByVal value As List(Of Class_BrickSet))
            m_BrickSets = value
        End Set
    End Property

    ''' <summary>
    ''' Walks the list and returns the first entry whose SetName equals SetName, converted to a
    ''' string. When two entries share a name, the earlier one wins. An empty name, a Nothing list
    ''' and no match all return "0", so a caller cannot tell a stored "0" from a missing entry.
    ''' </summary>
    Public Function Get_Value(ByVal SetName As String) As String
        Dim str As String = "0"
        If SetName <> "" Then
            If m_BrickSets IsNot Nothing Then
                For Each obj As Class_BrickSet In m_BrickSets
                    If obj.SetName = SetName Then
                        str = CStr(obj.SetValue)
                        Exit For
                    End If
                Next
            End If
        End If
        Return str
    End Function


    Public ReadOnly Property DoWriteOnly() As Boolean
        Get
            Return m_DoWriteOnly
        End Get
    End Property

    Private m_IsBaseSetting As Boolean = False
    Public Property IsBaseSetting() As Boolean
        Get
            Return m_IsBaseSetting
        End Get
        Set(ByVal value As Boolean)
            m_IsBaseSetting = value
        End Set
    End Property

    Private m_Project As String
    ''' <summary>
    ''' Projectname for this settings. This feild is used to organize settings for project in Brick
    ''' </summary>
    Public Property Project() As String
        Get
            Return m_Project
        End Get
        Set(ByVal value As String)
            m_Project = value
        End Set
    End Property

    ''' <summary>
    ''' The name for this setting
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Path to the Bricking Structure texture
    ''' </summary>
    Public Property StructureTexturePath() As String
        Get
            Return m_StructureTexturePath
        End Get
        Set(ByVal value As String)
            m_StructureTexturePath = value
        End Set
    End Property

    ''' <summary>
    ''' Path to the bricking groove texture
    ''' </summary>
    Public Property GrooveTexturePath() As String
        Get
            Return m_GrooveTexturePath
        End Get
        Set(ByVal value As String)
            m_GrooveTexturePath = value
        End Set
    End Property

    Public Property StructureTexturePath2() As String
        Get
            Return m_StructureTexturePath2
        End Get
        Set(ByVal value As String)
            m_StructureTexturePath2 = value
        End Set
    End Property

    ''' <summary>
    ''' No constructor fills this list, so it is Nothing until it is assigned.
    ''' </summary>
    Public Property HeightVariations() As List(Of Double)
        Get
            Return m_HeightVariations
        End Get
        Set(ByVal value As List(Of Double))
            m_HeightVariations = value
        End Set
    End Property


End Class
End Namespace
