' Parses a '|'-separated text of lengths into a list of doubles, which can be read and replaced
' through properties together with a start offset.
Imports System.Windows

Namespace Brick
''' <summary>
''' Holds a start offset and a repeating list of brick lengths.
''' </summary>
Public Class RowData

    Private _Cycle As List(Of Double)
    Private _StartDelta As Double

    ''' <summary>
    ''' Each part is converted to Double, and any part that fails conversion, such as an empty one,
    ''' becomes 0.25. For example, '0.5||1' yields 0.5, 0.25, 1.
    ''' </summary>
    Public Sub New(ByVal StartDelta As Double, ByVal Cycle As String)
        MyBase.New()
        Dim Parts As String() = Split(Cycle, "|")

        _StartDelta = StartDelta
        _Cycle = New List(Of Double)

        For Each Part As String In Parts
            Try
                _Cycle.Add(Part)
            Catch
                _Cycle.Add(0.25)
            End Try
        Next


    End Sub

    Public Property StartDelta() As Double
        Get
            Return _StartDelta
        End Get
        Set(ByVal value As Double)
            _StartDelta = value
        End Set
    End Property

    Public Property Cycle() As List(Of Double)
        Get
            Return _Cycle
        End Get
        Set(ByVal value As List(Of Double))
            _Cycle = value
        End Set
    End Property

End Class
End Namespace
