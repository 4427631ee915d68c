' Holds six flags describing what a selection supports (values, nodes, ranges, variables,
' excluding, multiple selection) and compares two such sets field by field.
Option Strict On
Option Explicit On 

Public Class SelUISelectionInfo
  Public WithValues As Boolean
  Public WithNodes As Boolean
  Public WithRanges As Boolean
  Public WithVariables As Boolean
  Public WithExcluding As Boolean
  Public WithMultipleSelection As Boolean

  ''' <summary>
  ''' Returns True only when all six flags match. pOther must not be Nothing, because its fields are
  ''' read without a check.
  ''' </summary>
  Public Function IsEqual(ByVal pOther As SelUISelectionInfo) As Boolean
    With pOther
      If Not Me.WithValues = .WithValues Then
        IsEqual = False
      ElseIf Not Me.WithNodes = .WithNodes Then
        IsEqual = False
      ElseIf Not Me.WithRanges = .WithRanges Then
        IsEqual = False
      ElseIf Not Me.WithVariables = .WithVariables Then
        IsEqual = False
      ElseIf Not Me.WithExcluding = .WithExcluding Then
        IsEqual = False
      ElseIf Not Me.WithMultipleSelection = .WithMultipleSelection Then
        IsEqual = False
      Else
        IsEqual = True
      End If
    End With
  End Function
End Class
