' A combo box that, when its list opens, widens the drop-down to fit its longest item text plus
' room for a vertical scroll bar, and never makes it narrower than the box itself.
Option Explicit On
Option Strict On
''' <summary>
''' Combobox which allows longer Text to be displayed
''' </summary>
''' <remarks></remarks>
Public Class SelUICtrlExtendedCombo
    Inherits System.Windows.Forms.ComboBox

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region


    Private Function GetDropDownWidth(ByVal pCombobox As ComboBox) As Integer
        Dim lCurrWidth As Integer
        Dim lMaxWidth As Integer
        Dim lScrollbarWidth As Integer
        Dim lText As String
        lMaxWidth = 0
        ' The graphics object is created from the combo so that text is measured against the
        ' combo's own surface. It is disposed once every item has been measured.
        Dim lGraphicsSystem As System.Drawing.Graphics = pCombobox.CreateGraphics
        lScrollbarWidth = System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
        Dim lCount As Integer
        For lCount = 0 To (pCombobox.Items.Count - 1)
            lText = pCombobox.Items.Item(lCount).ToString
            ' The scroll-bar width is added to each item, not just to the widest one. This gives
            ' the same maximum as adding it once.
            lCurrWidth = CInt(lGraphicsSystem.MeasureString(lText, pCombobox.Font).Width) + lScrollbarWidth
            If lCurrWidth > lMaxWidth Then
                lMaxWidth = lCurrWidth
            End If
        Next lCount
        lGraphicsSystem.Dispose()
        Return lMaxWidth
    End Function

    Private Sub ExtendedCombo_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DropDown
        Dim lMaxwidth As Integer
        lMaxwidth = GetDropDownWidth(Me)
        ' With no items the width stays 0, and the existing DropDownWidth is left unchanged.
        If lMaxwidth > 0 Then
            ' Windows never shows the list narrower than the box; Mono does, so the box's width is the least.
            lMaxwidth = Math.Max(lMaxwidth, Me.Width)
            Me.DropDownWidth = lMaxwidth
        End If
    End Sub
End Class
