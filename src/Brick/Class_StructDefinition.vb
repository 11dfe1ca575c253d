' Describes a repeating layout as rows, each with a start delta and a cycle of lengths, and walks
' it with two cursors: a row index and a position within that row's cycle. Callers move forward
' with NextLength and NextRow, which both wrap back to zero, and read StartDelta, Length and the
' neighbouring values at the current position. Reset returns both cursors to the first row and its
' first length.
Namespace Brick
Public Class Class_StructDefinition
    Private m_Rows As ArrayList
    Private m_Delta As Double
    Private m_RowIndex As Short
    Private m_CycleIndex As Short
    Private m_Name As String
    Public Sub New()
        Me.m_Rows = New ArrayList
    End Sub

    ''' <summary>
    ''' Data holds rows separated by ";", each written as "delta,cycle". Only the first two comma
    ''' fields are used, so any text after a second comma is dropped. For "0,a;0.5,b" two rows are
    ''' built, with deltas 0 and 0.5. An empty Data string or a row without a comma throws, and CDbl
    ''' reads the delta using the current culture.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Data As String)
        Me.m_Name = Name
        Dim RowDat() As String
        Dim RowsDat() As String = Split(Data, ";")
        Me.m_Rows = New ArrayList
        For Each Dat As String In RowsDat
            RowDat = Split(Dat, ",")
            m_Rows.Add(New RowData(CDbl(RowDat(0)), RowDat(1)))
        Next
    End Sub
    Public Sub Add(ByVal Delta As Double, ByVal cycle As String)
        m_Rows.Add(New RowData(Delta, cycle))
    End Sub

    Public Sub Reset()
        m_RowIndex = 0
        m_CycleIndex = 0
    End Sub

    Public Sub ResetCycle()
        m_CycleIndex = 0
    End Sub

    Public Sub NextRow()
        ' With three rows, index 2 wraps back to 0. In every case the cycle position restarts at
        ' the first length of the new row.
        If m_RowIndex + 1 = m_Rows.Count Then
            m_RowIndex = 0
        Else
            m_RowIndex += 1S
        End If
        m_CycleIndex = 0
    End Sub

    Public Sub NextLength()
        ' Wraps after the last length of the current row's cycle: with four lengths, position 3
        ' goes back to 0.
        If m_CycleIndex + 1 >= Me.Cycle.Count Then
            m_CycleIndex = 0
        Else
            m_CycleIndex += 1S
        End If
    End Sub

    Public ReadOnly Property Rows() As Short
        Get
            Return m_Rows.Count
        End Get
    End Property

    Public ReadOnly Property RowIndex() As Short
        Get
            Return m_RowIndex
        End Get
    End Property

    Public ReadOnly Property StartDelta() As Double
        Get
            Return m_Rows(m_RowIndex).StartDelta
        End Get
    End Property
    Public ReadOnly Property Previous_Cycle() As List(Of Double)
        Get
            Try
                ' At row 0, index -1 makes the ArrayList throw, and the catch returns the current
                ' row's cycle, so the first row acts as its own predecessor.
                Return m_Rows(m_RowIndex - 1).Cycle
            Catch ex As Exception
                Return m_Rows(m_RowIndex).Cycle
            End Try
        End Get
    End Property

    Public ReadOnly Property Cycle() As List(Of Double)
        Get
            Return m_Rows(m_RowIndex).Cycle
        End Get
    End Property

    Public ReadOnly Property Length() As Double
        Get

            ' This getter changes state: a position sitting exactly one past the end is reset to 0
            ' before the read.
            If m_CycleIndex = Me.Cycle.Count Then m_CycleIndex = 0
            Return m_Rows(m_RowIndex).Cycle(m_CycleIndex)
        End Get
    End Property

    Public ReadOnly Property PreviousLength() As Double
        Get
            Dim index As Short
            ' Steps backwards with wrap-around: at position 0 of a four-length cycle it reads
            ' position 3.
            If m_CycleIndex = 0 Then
                index = Me.Cycle.Count - 1
            Else
                index = m_CycleIndex - 1
            End If

            Return m_Rows(m_RowIndex).Cycle(index)
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

End Class
End Namespace
