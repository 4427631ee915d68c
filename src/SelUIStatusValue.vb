' Carries a status entry's key, display text and status type. The friend constructor sets all
' three, and they can be changed only from inside the assembly. SelUITableRow turns one into a row
' whose Tag is the status value itself.
Option Strict On
Option Explicit On 

Public Class SelUIStatusValue
  Private pKey As String
  Private pText As String
  Private pType As SelUIStatusType

  Friend Sub New(ByVal iKey As String, ByVal iText As String, ByVal iStatusType As SelUIStatusType)
    pKey = iKey : pText = iText
    pType = iStatusType
  End Sub

  Friend Property Key() As String
    Get
      Key = pKey
    End Get
    Set(ByVal Value As String)
      pKey = Value
    End Set
  End Property

  Friend Property Text() As String
    Get
      Text = pText
    End Get
    Set(ByVal Value As String)
      pText = Value
    End Set
  End Property

  Friend Property StatusType() As SelUIStatusType
    Get
      StatusType = pType
    End Get
    Set(ByVal Value As SelUIStatusType)
      pType = Value
    End Set
  End Property
End Class
