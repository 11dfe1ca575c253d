' Pairs a help text with the object name it describes; Class_Shorthelps looks entries up by that
' name in Obj. Each entry also keeps an ordered list of Picture items, whose images are read by
' position through the default property.
Namespace Brick
Public Class Class_Shorthelp

    Private m_Text As String
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    Private m_Obj As String
    Public Property Obj() As String
        Get
            Return m_Obj
        End Get
        Set(ByVal value As String)
            m_Obj = value
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller write sh(0) to get the Image of the first picture. Any exception returns
    ''' Nothing instead, for example an index past the end or a list that was set to Nothing.
    ''' </summary>
    Default Public ReadOnly Property Picture(ByVal Index) As System.Windows.Media.Imaging.BitmapSource
        Get
            Try
                Return Me.m_Pictures(Index).Image
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

    Public Sub New()
        m_Pictures = New List(Of Picture)
    End Sub

    Public Sub New(ByVal Obj As String, ByVal Text As String)
        Me.m_Text = Text
        m_Obj = Obj
        m_Pictures = New List(Of Picture)
    End Sub

    Private m_Pictures As List(Of Picture)
    Public Sub AddPicture(ByVal pict As Picture)
        m_Pictures.Add(pict)
    End Sub

    Public Sub RemovePicture(ByVal pict As Picture)
        m_Pictures.Remove(pict)
    End Sub

    ''' <summary>
    ''' Both constructors create an empty list, so AddPicture works unless this setter replaces the
    ''' list.
    ''' </summary>
    Public Property Pictures() As List(Of Picture)
        Get
            Return m_Pictures
        End Get
        Set(ByVal value As List(Of Picture))
            m_Pictures = value
        End Set
    End Property

End Class
End Namespace
