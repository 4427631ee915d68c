Option Strict On
Option Explicit On

''' <summary>
''' The chosen selections, in the order they were added.
''' </summary>
Public Class SelSelectedValues
    Implements ISelFullSelectedValues

    Private mValues As New List(Of ISelFullSelectedValue)

    ''' <param name="iName">Name of the collection; callers pass a placeholder and nothing reads it.</param>
    Public Sub New(ByVal iName As String)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ISelFullSelectedValues.Count
        Get
            Return mValues.Count
        End Get
    End Property

    ''' <summary>Zero-based.</summary>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue Implements ISelFullSelectedValues.Item
        Get
            Return mValues(iIndex)
        End Get
    End Property

    Public Sub Add(ByVal iValue As ISelFullSelectedValue) Implements ISelFullSelectedValues.Add
        mValues.Add(iValue)
    End Sub

    Public Sub Clear() Implements ISelFullSelectedValues.Clear
        mValues.Clear()
    End Sub

    ''' <summary>True when a held value has this key (SELConvert.ToSelectedValueKey).</summary>
    Public Function Contains(ByVal iKey As String) As Boolean Implements ISelFullSelectedValues.Contains
        For Each lValue As ISelFullSelectedValue In mValues
            If lValue IsNot Nothing AndAlso SELConvert.ToSelectedValueKey(lValue) = iKey Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mValues.GetEnumerator()
    End Function

End Class
