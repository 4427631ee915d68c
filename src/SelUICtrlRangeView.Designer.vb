Partial Class SelUICtrlRangeView
    Inherits System.Windows.Forms.UserControl

#Region "Dispose Handling"

    ''' -----------------------------------------------------------------------------
    ''' <summary>Disposes the current object. </summary>
    ''' <param name="disposing">if the object is not already disposed, Dispose is called. </param>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

#End Region

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpRangeControls As System.Windows.Forms.GroupBox
    Friend WithEvents pCtrlHighValSelector As SelUICtrlDDBox
    Friend WithEvents pCtrlLowValSelector As SelUICtrlDDBox
    Friend WithEvents cmbOperators As System.Windows.Forms.ComboBox

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grpRangeControls = New System.Windows.Forms.GroupBox()
        Me.pCtrlHighValSelector = New SelUICtrlDDBox()
        Me.pCtrlLowValSelector = New SelUICtrlDDBox()
        Me.cmbOperators = New System.Windows.Forms.ComboBox()
        Me.grpRangeControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRangeControls
        '
        Me.grpRangeControls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpRangeControls.Controls.Add(Me.pCtrlHighValSelector)
        Me.grpRangeControls.Controls.Add(Me.pCtrlLowValSelector)
        Me.grpRangeControls.Controls.Add(Me.cmbOperators)
        Me.grpRangeControls.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpRangeControls.Location = New System.Drawing.Point(0, 0)
        Me.grpRangeControls.Name = "grpRangeControls"
        Me.grpRangeControls.Size = New System.Drawing.Size(150, 150)
        Me.grpRangeControls.TabIndex = 1
        Me.grpRangeControls.TabStop = False
        '
        'pCtrlHighValSelector
        '
        Me.pCtrlHighValSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pCtrlHighValSelector.IsEditable = True
        Me.pCtrlHighValSelector.Location = New System.Drawing.Point(8, 88)
        Me.pCtrlHighValSelector.Name = "pCtrlHighValSelector"
        Me.pCtrlHighValSelector.Selections = Nothing
        Me.pCtrlHighValSelector.SelectorContext = Nothing
        Me.pCtrlHighValSelector.Size = New System.Drawing.Size(134, 21)
        Me.pCtrlHighValSelector.TabIndex = 3
        '
        'pCtrlLowValSelector
        '
        Me.pCtrlLowValSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pCtrlLowValSelector.IsEditable = True
        Me.pCtrlLowValSelector.Location = New System.Drawing.Point(8, 64)
        Me.pCtrlLowValSelector.Name = "pCtrlLowValSelector"
        Me.pCtrlLowValSelector.Selections = Nothing
        Me.pCtrlLowValSelector.SelectorContext = Nothing
        Me.pCtrlLowValSelector.Size = New System.Drawing.Size(134, 21)
        Me.pCtrlLowValSelector.TabIndex = 2
        '
        'cmbOperators
        '
        Me.cmbOperators.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOperators.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperators.Items.AddRange(New Object() {"Equal To", "Between"})
        Me.cmbOperators.Location = New System.Drawing.Point(8, 40)
        Me.cmbOperators.Name = "cmbOperators"
        Me.cmbOperators.Size = New System.Drawing.Size(134, 21)
        Me.cmbOperators.TabIndex = 1
        '
        'SelUICtrlRangeView
        '
        Me.Controls.Add(Me.grpRangeControls)
        Me.Name = "SelUICtrlRangeView"
        Me.grpRangeControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
