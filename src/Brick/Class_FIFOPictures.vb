' Keeps a newest-first list of pictures with a size limit (10 unless a constructor sets another).
' Add and Insert both put the item at index 0 and then drop entries from the end, so the oldest go
' first. Setting StackCount trims the same way.
Imports System.Collections.Generic

Namespace Brick
Public Class Class_FIFOPictures
    Inherits List(Of Picture)
    Private StackLimit As Int16 = 10
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal StackCount As Int16)
        MyBase.New()
        StackLimit = StackCount
    End Sub
    Public Sub New(ByVal collection As System.Collections.Generic.ICollection(Of Picture), Optional ByVal StackCount As Int16 = 10)
        ' The copied collection is not trimmed here. The limit first applies on the next Add,
        ' Insert or StackCount set.
        MyBase.New(collection)
        StackLimit = StackCount
    End Sub
    Public Overloads Sub Add(ByVal pict As Picture)
        MyBase.Insert(0, pict)
        ' Each pass removes the first entry past the limit. With limit 10 and 11 items,
        ' RemoveAt(10) drops the oldest once. A limit of 0 empties the list.
        While Count > StackLimit
            RemoveAt(StackLimit)
        End While
    End Sub
    Public Overloads Sub Insert(ByVal Index As Int16, ByVal item As Picture)
        MyBase.Insert(0, item)
        While Count > StackLimit
            RemoveAt(StackLimit)
        End While
    End Sub
    Public Property StackCount() As Int16
        Get
            Return StackLimit
        End Get
        Set(ByVal value As Int16)
            StackLimit = value
            While Count > StackLimit
                RemoveAt(StackLimit)
            End While
        End Set
    End Property
End Class
End Namespace
