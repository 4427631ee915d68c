' Keeps tool/control pairs in insertion order, reachable by 1-based position or by tool.
Option Strict On
Option Explicit On 

Imports System.Collections

Friend Class SelUIToolControlInfos
  Inherits CollectionBase

  Public Sub Add(ByVal pInfo As SelUIToolControlInfo)
    List.Add(pInfo)
  End Sub

  ''' <summary>
  ''' Index 1 maps to the first stored element; an index of 0 or less throws.
  ''' </summary>
  Default Public Property Item(ByVal pIndex As Integer) As SelUIToolControlInfo
    Get
      Return CType(List.Item(pIndex - 1), SelUIToolControlInfo)
    End Get
    Set(ByVal Value As SelUIToolControlInfo)
      List.Item(pIndex - 1) = Value
    End Set
  End Property

  ''' <summary>
  ''' Matches by reference and returns the first match in list order, or Nothing when no entry holds
  ''' that tool.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal pKey As SelUITool) As SelUIToolControlInfo
    Get
      For Each lInfo As SelUIToolControlInfo In List
        If lInfo.Tool Is pKey Then Return lInfo
      Next
      Return Nothing
    End Get
  End Property
End Class
