Partial Class SelUICtrlHierarchySelector

    'UserControl überschreibt den Löschvorgang und führt die Bereinigung durch,
    'bevor das Control gelöscht wird. Dadurch wird sichergestellt, dass an dieser
    'Stelle Code zum Bereinigen vorhanden ist und nicht übersehen wird.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents cmbHierarchies As SelUICtrlExtendedCombo
    Friend WithEvents ttHierSelector As System.Windows.Forms.ToolTip
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmbHierarchies = New com.sap.bi.et.selector.BExSelectorDialog.SelUICtrlExtendedCombo
        Me.ttHierSelector = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmbHierarchies
        '
        Me.cmbHierarchies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbHierarchies.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHierarchies.Location = New System.Drawing.Point(0, 0)
        Me.cmbHierarchies.Name = "cmbHierarchies"
        Me.cmbHierarchies.Size = New System.Drawing.Size(161, 21)
        Me.cmbHierarchies.TabIndex = 0
        '
        'SelUICtrlHierarchySelector
        '
        Me.Controls.Add(Me.cmbHierarchies)
        Me.Name = "SelUICtrlHierarchySelector"
        Me.Size = New System.Drawing.Size(160, 21)
        Me.ResumeLayout(False)

    End Sub

End Class
