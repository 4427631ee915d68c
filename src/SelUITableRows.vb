Option Strict On
Option Explicit On 

Imports System.Collections

''' <summary>
''' Index 1 maps to list position 0. An index of 0 or above Count throws
''' ArgumentOutOfRangeException.
''' </summary>
Friend Class SelUITableRows
  Inherits CollectionBase

  ''' <summary>
  ''' Appends the row, so the newest row has index Count.
  ''' </summary>
  Public Sub Add(ByVal pTableRow As ISelUITableRow)
    List.Add(pTableRow)
  End Sub
  ''' <summary>Returns the ISelUITableRow at specified index (starting with 1)</summary>
  ''' <param name="pIndex">Index of row (starting with 1, not 0)</param>
  ''' <returns>ISelUITableRow</returns>
  Default Public Property Item(ByVal pIndex As Integer) As ISelUITableRow
    Get
      Return CType(List.Item(pIndex - 1), ISelUITableRow)
    End Get
    Set(ByVal value As ISelUITableRow)
      List.Item(pIndex - 1) = value
    End Set
  End Property
End Class
