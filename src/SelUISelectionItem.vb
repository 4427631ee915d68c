' Stores one selection entry behind the ISelUISelectionItem interface: its type, key, text,
' exclusion flag, operator, offset flag and an arbitrary tag. Key, Text, IsExcluded and HasOffset
' can change after construction, while the type, operator and tag are fixed by the constructor.
' IsEqual and Clone let callers compare entries and copy them.
Option Strict On
Option Explicit On 

Friend Class SelUISelectionItem
  Implements ISelUISelectionItem

  Private pSelectionType As SelUISelectionType
  Private pKey As String
  Private pText As String
  Private pIsExcluded As Boolean
  Private pHasOffset As Boolean
  Private pTag As Object
  Private pOperatorType As api.SELTOperatorType

  ''' <summary>
  ''' HasOffset is not a constructor parameter, so a new item starts with it False until it is set.
  ''' </summary>
  Sub New(ByVal iSelectionType As SelUISelectionType, _
          ByVal iKey As String, ByVal iText As String, ByVal iIsExcluded As Boolean, _
          ByVal iOperatorType As api.SELTOperatorType, ByVal iTag As Object)

    pSelectionType = iSelectionType
    pKey = iKey : pText = iText
    pIsExcluded = iIsExcluded
    pOperatorType = iOperatorType
    pTag = iTag
  End Sub

  Public Property IsExcluded() As Boolean Implements ISelUISelectionItem.IsExcluded
    Get
      IsExcluded = pIsExcluded
    End Get
    Set(ByVal Value As Boolean)
      pIsExcluded = Value
    End Set
  End Property

  Friend Property Key() As String Implements ISelUISelectionItem.Key
    Get
      Key = pKey
    End Get
    Set(ByVal Value As String)
      pKey = Value
    End Set
  End Property

  Public ReadOnly Property SelectionType() As SelUISelectionType Implements ISelUISelectionItem.SelectionType
    Get
      SelectionType = pSelectionType
    End Get
  End Property

  Public ReadOnly Property OperatorType() As api.SELTOperatorType Implements ISelUISelectionItem.OperatorType
    Get
      OperatorType = pOperatorType
    End Get
  End Property

  Public Property HasOffset() As Boolean Implements ISelUISelectionItem.HasOffset
    Get
      HasOffset = pHasOffset
    End Get
    Set(ByVal value As Boolean)
      pHasOffset = value
    End Set
  End Property

  Public ReadOnly Property Tag() As Object Implements ISelUISelectionItem.Tag
    Get
      Tag = pTag
    End Get
  End Property

  Friend Property Text() As String Implements ISelUISelectionItem.Text
    Get
      Text = pText
    End Get
    Set(ByVal Value As String)
      pText = Value
    End Set
  End Property

  ''' <summary>
  ''' Compares key, operator, offset flag and selection type in that order and stops at the first
  ''' difference. Text, exclusion and tag are ignored, so an excluded entry and an included entry
  ''' with the same key count as equal. The key uses VB string equality, where Nothing equals an
  ''' empty string.
  ''' </summary>
  Public Function IsEqual(ByVal iOther As ISelUISelectionItem) As Boolean Implements ISelUISelectionItem.IsEqual
    With iOther
      If Not pKey = .Key Then
        IsEqual = False
      ElseIf Not pOperatorType = .OperatorType Then
        IsEqual = False
      ElseIf Not pHasOffset = .HasOffset Then
        IsEqual = False
      ElseIf Not pSelectionType = .SelectionType Then
        IsEqual = False
      Else
        IsEqual = True
      End If
    End With
  End Function

  Public Function Clone() As ISelUISelectionItem Implements ISelUISelectionItem.Clone
    ' The new item refers to the same Tag object as this one and keeps its offset flag.
    Clone = New SelUISelectionItem(pSelectionType, pKey, pText, pIsExcluded, pOperatorType, pTag)
    Clone.HasOffset = pHasOffset
  End Function
End Class
