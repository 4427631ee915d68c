Option Explicit On
Option Strict On

' Stand-in for the outside drawing and visual-style values that the designers assign:
' Syncfusion.Drawing.BrushInfo with GradientStyle, and Syncfusion.Windows.Forms.VisualStyle.
' They are held as set; nothing in src reads them back.

Namespace Syncfusion.Drawing

    ''' <summary>
    ''' Direction of a two-colour gradient.
    ''' </summary>
    Public Enum GradientStyle
        None = 0
        ForwardDiagonal = 1
        BackwardDiagonal = 2
    End Enum

    ''' <summary>
    ''' A brush description: empty, or a gradient between two colours.
    ''' </summary>
    Public Class BrushInfo

        Private ReadOnly mGradientStyle As GradientStyle
        Private ReadOnly mForeColor As System.Drawing.Color
        Private ReadOnly mBackColor As System.Drawing.Color

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal pGradientStyle As GradientStyle, ByVal pForeColor As System.Drawing.Color, ByVal pBackColor As System.Drawing.Color)
            MyBase.New()
            mGradientStyle = pGradientStyle
            mForeColor = pForeColor
            mBackColor = pBackColor
        End Sub

    End Class

End Namespace

Namespace Syncfusion.Windows.Forms

    ''' <summary>
    ''' The look a control is asked to take.
    ''' </summary>
    Public Enum VisualStyle
        [Default] = 0
        WindowsXP = 1
        Office2003 = 2
    End Enum

End Namespace
