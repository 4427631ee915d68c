Imports Syncfusion.Windows.Forms.Tools

Partial Class SelUICtrlTree

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required by the Windows Form Designer.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Dim parentStyleInfo As TreeNodeAdvStyleInfo = New TreeNodeAdvStyleInfo

        '
        'SelUICtrlTree
        '
        Me.AllowDrop = True
        Me.AllowMouseBasedSelection = True
        parentStyleInfo.EnsureDefaultOptionedChild = True
        Me.BaseStylePairs.AddRange(New StyleNamePair() {New StyleNamePair("Standard", parentStyleInfo)})
        Me.HideSelection = False

        ' 
        ' helpText
        '
        Me.HelpTextControl.BackgroundColor = New Syncfusion.Drawing.BrushInfo()
        Me.HelpTextControl.Border3DStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.HelpTextControl.BorderSingle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.HelpTextControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpTextControl.IgnoreKeys = True
        Me.HelpTextControl.Location = New System.Drawing.Point(732, 0)
        Me.HelpTextControl.Name = "helpText"
        Me.HelpTextControl.RestrictWidth = 0
        Me.HelpTextControl.Size = New System.Drawing.Size(50, 17)
        Me.HelpTextControl.TabIndex = 0
        Me.HelpTextControl.Text = "help text"
        Me.HelpTextControl.Visible = False

        '
        'toolTip
        '
        Me.ToolTipControl.BackColor = System.Drawing.SystemColors.Info
        Me.ToolTipControl.BackgroundColor = New Syncfusion.Drawing.BrushInfo()
        Me.ToolTipControl.Border3DStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.ToolTipControl.BorderSingle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.ToolTipControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ToolTipControl.IgnoreKeys = True
        Me.ToolTipControl.Location = New System.Drawing.Point(642, 0)
        Me.ToolTipControl.Name = "toolTip"
        Me.ToolTipControl.RestrictWidth = 0
        Me.ToolTipControl.Size = New System.Drawing.Size(41, 17)
        Me.ToolTipControl.TabIndex = 1
        Me.ToolTipControl.Text = "toolTip"
        Me.ToolTipControl.Visible = False
    End Sub

End Class
