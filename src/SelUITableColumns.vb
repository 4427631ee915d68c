Option Strict On
Option Explicit On 

Imports System.Collections

Friend Class SelUITableColumns
  Inherits CollectionBase

  ''' <summary>
  ''' Appends the column, so the newest column has index Count.
  ''' </summary>
  Public Sub Add(ByVal pTableColumn As ISelUITableColumn)
    List.Add(pTableColumn)
  End Sub
  ''' <summary>Returns the ISelUITableColumn at specified index (starting with 1)</summary>
  ''' <param name="pIndex">Index of column (starting with 1, not 0)</param>
  ''' <returns>ISelUITableColumn</returns>
  Default Public Property Item(ByVal pIndex As Integer) As ISelUITableColumn
    Get
      ' Index 1 maps to list position 0. An index of 0 or above Count throws
      ' ArgumentOutOfRangeException.
      Return CType(List.Item(pIndex - 1), ISelUITableColumn)
    End Get
    Set(ByVal value As ISelUITableColumn)
      List.Item(pIndex - 1) = value
    End Set
  End Property
End Class
