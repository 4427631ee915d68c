' Pairs a tool type with its caption as an immutable value.
Option Strict On
Option Explicit On 

Friend Class SelUITool
  Private mToolType As SelUIToolType
  Private mCaption As String

  Public Sub New(ByVal pToolType As SelUIToolType, ByVal pCaption As String)
    mToolType = pToolType : mCaption = pCaption
  End Sub

  Public ReadOnly Property ToolType() As SelUIToolType
    Get
      Return mToolType
    End Get
  End Property

  Public ReadOnly Property Caption() As String
    Get
      Return mCaption
    End Get
  End Property

  ''' <summary>
  ''' Returning the caption lets anything that shows the tool through ToString display its caption.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return mCaption
  End Function
End Class
