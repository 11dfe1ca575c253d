' Bundles a solid color brush, a separate color and a shadow-or-light tag. It is a plain holder
' with no logic. The empty constructor leaves the brush Nothing, the color at its default and the
' tag at Shadow.
Imports System.Windows
Imports System.Windows.Media

Namespace Brick
Public Class Class_ContourBrush

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Backed by Byte, and since Shadow is 0 it is the value of any unset tag.
    ''' </summary>
    Public Enum ContourType As Byte
        Shadow = 0
        Light = 1
    End Enum


    Public Sub New(ByVal CBrush As SolidColorBrush, ByVal Contour As ContourType, ByVal CColor As Color)
        Me.objCBrush = CBrush
        Me.bytContour = Contour
        ' The color is stored apart from the brush, and nothing here keeps it equal to
        ' CBrush.Color.
        Me.objCColor = CColor
    End Sub

    Private bytContour As ContourType
    Property Contour As ContourType
        Get
            Return bytContour
        End Get
        Set(value As ContourType)
            bytContour = value
        End Set
    End Property

    Private objCBrush As SolidColorBrush
    Property CBrush As SolidColorBrush
        Get
            Return objCBrush
        End Get
        Set(value As SolidColorBrush)
            objCBrush = value
        End Set
    End Property

    Private objCColor As Color

    Property CColor As Color
        Get
            Return objCColor
        End Get
        Set(value As Color)
            objCColor = value
        End Set
    End Property

End Class
End Namespace
