' Holds a name and value pair as strings. The class is marked serializable so a formatter can
' store it. The empty constructor leaves both fields Nothing.
Namespace Brick
<Serializable()>
Public Class Class_BrickSet

    Public Sub New()

    End Sub

    Public Sub New(ByVal SetName As String, ByVal SetValue As String)
        strSetName = SetName
        strSetValue = SetValue
    End Sub

    Private strSetName As String
    ''' <summary>
    ''' With no As clause the property is typed Object, and the setter converts whatever it gets to
    ''' String when storing it; SetValue works the same way.
    ''' </summary>
    Public Property SetName
        Get
            Return strSetName
        End Get
        Set(ByVal value)
            strSetName = value
        End Set
    End Property

    Private strSetValue As String
    Public Property SetValue
        Get
            Return strSetValue
        End Get
        Set(ByVal value)
            strSetValue = value
        End Set
    End Property

End Class
End Namespace
