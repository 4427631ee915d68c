' Links a tool to the Windows Forms control that shows it. Both references are fixed at
' construction, and SelUIToolControlInfos looks entries up by their tool.
Option Strict On
Option Explicit On 


Friend Class SelUIToolControlInfo
  Private mTool As SelUITool
  Private mToolControl As System.Windows.Forms.Control

  Public Sub New(ByVal pTool As SelUITool, ByVal pToolControl As System.Windows.Forms.Control)
    mTool = pTool : mToolControl = pToolControl
  End Sub

  Public ReadOnly Property Tool() As SelUITool
    Get
      Return mTool
    End Get
  End Property

  Public ReadOnly Property ToolControl() As System.Windows.Forms.Control
    Get
      Return mToolControl
    End Get
  End Property
End Class
