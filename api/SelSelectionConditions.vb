Option Strict On
Option Explicit On

''' <summary>
''' Restrictions, in the order added.
''' </summary>
Public Class SelSelectionConditions
    Implements ISelSelectionConditions

    Private mConditions As New List(Of ISelSelectionCondition)

    ''' <param name="iName">Name of the collection; callers pass a placeholder and nothing reads it.</param>
    Public Sub New(ByVal iName As String)
    End Sub

    Public Function Contains(ByVal iKey As String) As Boolean Implements ISelSelectionConditions.Contains
        For Each lCondition As ISelSelectionCondition In mConditions
            If lCondition.Key = iKey Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub Add(ByVal iCondition As ISelSelectionCondition) Implements ISelSelectionConditions.Add
        mConditions.Add(iCondition)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mConditions.GetEnumerator()
    End Function

End Class

''' <summary>
''' The conditions of one search, in the order added.
''' </summary>
Public Class SelHierSelectionConditions
    Implements ISelHierSelectionConditions

    Private mConditions As New List(Of ISelHierSelectionCondition)

    ''' <param name="iName">Name of the collection; callers pass a placeholder and nothing reads it.</param>
    Public Sub New(ByVal iName As String)
    End Sub

    Public Sub Add(ByVal iCondition As ISelHierSelectionCondition) Implements ISelHierSelectionConditions.Add
        mConditions.Add(iCondition)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mConditions.GetEnumerator()
    End Function

End Class
