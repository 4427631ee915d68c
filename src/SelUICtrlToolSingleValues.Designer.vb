Partial Class SelUICtrlToolSingleValues

	'UserControl overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
#Region " Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.pnlDateSelector = New System.Windows.Forms.Panel
		Me.dtpDate = New System.Windows.Forms.DateTimePicker
		Me.lblDate = New System.Windows.Forms.Label
		Me.pnlBottom = New System.Windows.Forms.Panel
		Me.edtDirectInput = New System.Windows.Forms.TextBox
		Me.picVarHier = New System.Windows.Forms.PictureBox
		Me.edtVarHierDisplay = New System.Windows.Forms.TextBox
		Me.btnVarHier = New System.Windows.Forms.Button
		Me.lblDirectInput = New System.Windows.Forms.Label
		Me.chkVariableHierarchy = New System.Windows.Forms.CheckBox
		Me.pnlSearch = New System.Windows.Forms.Panel
		Me.grpSearch = New System.Windows.Forms.GroupBox
		Me.picValueHelp = New System.Windows.Forms.PictureBox
		Me.btnStartSearch = New System.Windows.Forms.Button
		Me.mValueHelp3 = New SelUICtrlDDBox
		Me.cmbAttrib3 = New SelUICtrlExtendedCombo
		Me.edtParentNode = New System.Windows.Forms.TextBox
		Me.cmdValueHelp = New System.Windows.Forms.Button
		Me.mValueHelp2 = New SelUICtrlDDBox
		Me.lblParentNode = New System.Windows.Forms.Label
		Me.cmbAttrib2 = New SelUICtrlExtendedCombo
		Me.mValueHelp1 = New SelUICtrlDDBox
		Me.lblHierNode = New System.Windows.Forms.Label
		Me.cmbAttrib1 = New SelUICtrlExtendedCombo
		Me.lnkToggleSearch = New System.Windows.Forms.LinkLabel
		Me.pnlViewContainer = New System.Windows.Forms.Panel
		Me.pnlHierarchySelector = New System.Windows.Forms.Panel
		Me.mHierarchySelector = New SelUICtrlHierarchySelector
		Me.lblHierarchy = New System.Windows.Forms.Label
		Me.ttDialog = New System.Windows.Forms.ToolTip(Me.components)
		Me.cxmMenu = New System.Windows.Forms.ContextMenu
		Me.pnlDateSelector.SuspendLayout()
		Me.pnlBottom.SuspendLayout()
		Me.pnlSearch.SuspendLayout()
		Me.grpSearch.SuspendLayout()
		Me.pnlHierarchySelector.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlDateSelector
		'
		Me.pnlDateSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlDateSelector.Controls.Add(Me.dtpDate)
		Me.pnlDateSelector.Controls.Add(Me.lblDate)
		Me.pnlDateSelector.Location = New System.Drawing.Point(0, 25)
		Me.pnlDateSelector.Name = "pnlDateSelector"
		Me.pnlDateSelector.Size = New System.Drawing.Size(280, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.pnlDateSelector.TabIndex = 10000
		Me.pnlDateSelector.Visible = False
		'
		'dtpDate
		'
		Me.dtpDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.dtpDate.Location = New System.Drawing.Point(120, 0)
		Me.dtpDate.Name = "dtpDate"
		Me.dtpDate.Size = New System.Drawing.Size(88, 20)
		Me.dtpDate.TabIndex = 10000
		'
		'lblDate
		'
		Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblDate.Location = New System.Drawing.Point(0, 4)
		Me.lblDate.Name = "lblDate"
		Me.lblDate.Size = New System.Drawing.Size(120, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.lblDate.TabIndex = 10000
		Me.lblDate.Text = "Date"
		'
		'pnlBottom
		'
		Me.pnlBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlBottom.Controls.Add(Me.edtDirectInput)
		Me.pnlBottom.Controls.Add(Me.picVarHier)
		Me.pnlBottom.Controls.Add(Me.edtVarHierDisplay)
		Me.pnlBottom.Controls.Add(Me.btnVarHier)
		Me.pnlBottom.Controls.Add(Me.lblDirectInput)
		Me.pnlBottom.Controls.Add(Me.chkVariableHierarchy)
		Me.pnlBottom.Location = New System.Drawing.Point(0, 266)
		Me.pnlBottom.Name = "pnlBottom"
		Me.pnlBottom.Size = New System.Drawing.Size(280, 23)
		Me.pnlBottom.TabIndex = 10000
		'
		'edtDirectInput
		'
		Me.edtDirectInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.edtDirectInput.Location = New System.Drawing.Point(91, 0)
		Me.edtDirectInput.Name = "edtDirectInput"
		Me.edtDirectInput.Size = New System.Drawing.Size(193, 20)
		Me.edtDirectInput.TabIndex = 10000
		Me.edtDirectInput.Text = ""
		Me.edtDirectInput.Visible = False
		'
		'picVarHier
		'
		Me.picVarHier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picVarHier.Location = New System.Drawing.Point(257, 2)
		Me.picVarHier.Name = "picVarHier"
		Me.picVarHier.Size = New System.Drawing.Size(17, 17)
		Me.picVarHier.TabIndex = 10000
		Me.picVarHier.TabStop = False
		Me.picVarHier.Visible = False
		'
		'edtVarHierDisplay
		'
		Me.edtVarHierDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.edtVarHierDisplay.Location = New System.Drawing.Point(120, 0)
		Me.edtVarHierDisplay.Name = "edtVarHierDisplay"
		Me.edtVarHierDisplay.ReadOnly = True
		Me.edtVarHierDisplay.Size = New System.Drawing.Size(cSEARCH_PANEL_HEIGHT_ACTIVE, 20)
		Me.edtVarHierDisplay.TabIndex = 10000
		Me.edtVarHierDisplay.Text = ""
		Me.edtVarHierDisplay.Visible = False
		'
		'btnVarHier
		'
		Me.btnVarHier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnVarHier.Location = New System.Drawing.Point(255, 0)
		Me.btnVarHier.Name = "btnVarHier"
		Me.btnVarHier.Size = New System.Drawing.Size(cSEARCH_PANEL_HEIGHT_INACTIVE, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.btnVarHier.TabIndex = 10000
		Me.btnVarHier.Text = ".."
		Me.btnVarHier.Visible = False
		'
		'lblDirectInput
		'
		Me.lblDirectInput.Location = New System.Drawing.Point(1, 3)
		Me.lblDirectInput.Name = "lblDirectInput"
		Me.lblDirectInput.Size = New System.Drawing.Size(85, 16)
		Me.lblDirectInput.TabIndex = 10000
		Me.lblDirectInput.Text = com.sap.bi.et.selector.api.SELTexts.DirectInput
		Me.lblDirectInput.Visible = False
		Me.edtDirectInput.AccessibleName = Me.lblDirectInput.Text
		'
		'chkVariableHierarchy
		'
		Me.chkVariableHierarchy.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkVariableHierarchy.Location = New System.Drawing.Point(0, 0)
		Me.chkVariableHierarchy.Name = "chkVariableHierarchy"
		Me.chkVariableHierarchy.Size = New System.Drawing.Size(117, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.chkVariableHierarchy.TabIndex = 10000
		Me.chkVariableHierarchy.Text = "Variable Hierarchy"
		Me.chkVariableHierarchy.Visible = False
		'
		'pnlSearch
		'
		Me.pnlSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlSearch.Controls.Add(Me.grpSearch)
		Me.pnlSearch.Controls.Add(Me.lnkToggleSearch)
		Me.pnlSearch.Location = New System.Drawing.Point(0, 53)
		Me.pnlSearch.Name = "pnlSearch"
		Me.pnlSearch.Size = New System.Drawing.Size(280, cSEARCH_PANEL_HEIGHT_ACTIVE)
		Me.pnlSearch.TabIndex = 10000
		'
		'grpSearch
		'
		Me.grpSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.grpSearch.Controls.Add(Me.btnStartSearch)
		Me.grpSearch.Controls.Add(Me.picValueHelp)
		Me.grpSearch.Controls.Add(Me.mValueHelp3)
		Me.grpSearch.Controls.Add(Me.cmbAttrib3)
		Me.grpSearch.Controls.Add(Me.edtParentNode)
		Me.grpSearch.Controls.Add(Me.cmdValueHelp)
		Me.grpSearch.Controls.Add(Me.mValueHelp2)
		Me.grpSearch.Controls.Add(Me.lblParentNode)
		Me.grpSearch.Controls.Add(Me.cmbAttrib2)
		Me.grpSearch.Controls.Add(Me.mValueHelp1)
		Me.grpSearch.Controls.Add(Me.lblHierNode)
		Me.grpSearch.Controls.Add(Me.cmbAttrib1)
		Me.grpSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.grpSearch.Location = New System.Drawing.Point(0, 16)
		Me.grpSearch.Name = "grpSearch"
		Me.grpSearch.Size = New System.Drawing.Size(280, 114)
		Me.grpSearch.TabIndex = 10000
		Me.grpSearch.TabStop = False
		'
		'picValueHelp
		'
		Me.picValueHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picValueHelp.Location = New System.Drawing.Point(257, 37)
		Me.picValueHelp.Name = "picValueHelp"
		Me.picValueHelp.Size = New System.Drawing.Size(17, 17)
		Me.picValueHelp.TabIndex = 10000
		Me.picValueHelp.TabStop = False
		'
		'btnStartSearch
		'
		Me.btnStartSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnStartSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnStartSearch.Location = New System.Drawing.Point(176, 86)
		Me.btnStartSearch.Name = "btnStartSearch"
		Me.btnStartSearch.Size = New System.Drawing.Size(100, 22)
		Me.btnStartSearch.TabIndex = 10000
		Me.btnStartSearch.Text = com.sap.bi.et.selector.api.SELTexts.StartSearch
		'
		'mValueHelp3
		'
		Me.mValueHelp3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.mValueHelp3.IsEditable = True
		Me.mValueHelp3.Location = New System.Drawing.Point(120, 60)
		Me.mValueHelp3.Name = "mValueHelp3"
		Me.mValueHelp3.Selections = Nothing
		Me.mValueHelp3.SelectorContext = Nothing
		Me.mValueHelp3.Size = New System.Drawing.Size(156, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.mValueHelp3.TabIndex = 10000
		'
		'cmbAttrib3
		'
		Me.cmbAttrib3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAttrib3.Location = New System.Drawing.Point(6, 60)
		Me.cmbAttrib3.Name = "cmbAttrib3"
		Me.cmbAttrib3.Size = New System.Drawing.Size(114, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.cmbAttrib3.TabIndex = 10000
		'
		'edtParentNode
		'
		Me.edtParentNode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.edtParentNode.Enabled = True
		Me.edtParentNode.ReadOnly = True
		Me.edtParentNode.Location = New System.Drawing.Point(120, 35)
		Me.edtParentNode.Name = "edtParentNode"
		Me.edtParentNode.Size = New System.Drawing.Size(cSEARCH_PANEL_HEIGHT_ACTIVE, 20)
		Me.edtParentNode.TabIndex = 10000
		Me.edtParentNode.Text = ""
		'
		'cmdValueHelp
		'
		Me.cmdValueHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdValueHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdValueHelp.Location = New System.Drawing.Point(255, 35)
		Me.cmdValueHelp.Name = "cmdValueHelp"
		Me.cmdValueHelp.Size = New System.Drawing.Size(cSEARCH_PANEL_HEIGHT_INACTIVE, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.cmdValueHelp.TabIndex = 10000
		Me.cmdValueHelp.Text = ".."
		'
		'mValueHelp2
		'
		Me.mValueHelp2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.mValueHelp2.IsEditable = True
		Me.mValueHelp2.Location = New System.Drawing.Point(120, 35)
		Me.mValueHelp2.Name = "mValueHelp2"
		Me.mValueHelp2.Selections = Nothing
		Me.mValueHelp2.SelectorContext = Nothing
		Me.mValueHelp2.Size = New System.Drawing.Size(156, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.mValueHelp2.TabIndex = 10000
		'
		'lblParentNode
		'
		Me.lblParentNode.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblParentNode.Location = New System.Drawing.Point(6, 40)
		Me.lblParentNode.Name = "lblParentNode"
		Me.lblParentNode.Size = New System.Drawing.Size(116, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.lblParentNode.TabIndex = 10000
		Me.lblParentNode.Text = "Parent Node"
		Me.lblParentNode.Visible = False
		'
		'cmbAttrib2
		'
		Me.cmbAttrib2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAttrib2.Location = New System.Drawing.Point(6, 35)
		Me.cmbAttrib2.Name = "cmbAttrib2"
		Me.cmbAttrib2.Size = New System.Drawing.Size(114, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.cmbAttrib2.TabIndex = 10000
		'
		'mValueHelp1
		'
		Me.mValueHelp1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.mValueHelp1.IsEditable = True
		Me.mValueHelp1.Location = New System.Drawing.Point(120, 11)
		Me.mValueHelp1.Name = "mValueHelp1"
		Me.mValueHelp1.Selections = Nothing
		Me.mValueHelp1.SelectorContext = Nothing
		Me.mValueHelp1.Size = New System.Drawing.Size(156, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.mValueHelp1.TabIndex = 10000
		'
		'lblHierNode
		'
		Me.lblHierNode.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblHierNode.Location = New System.Drawing.Point(6, 15)
		Me.lblHierNode.Name = "lblHierNode"
		Me.lblHierNode.Size = New System.Drawing.Size(116, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.lblHierNode.TabIndex = 10000
		Me.lblHierNode.Text = "Hierarchy Node"
		Me.lblHierNode.Visible = False
		'
		'cmbAttrib1
		'
		Me.cmbAttrib1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAttrib1.Location = New System.Drawing.Point(6, 10)
		Me.cmbAttrib1.Name = "cmbAttrib1"
		Me.cmbAttrib1.Size = New System.Drawing.Size(114, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.cmbAttrib1.TabIndex = 10000
		'
		'lnkToggleSearch
		'
		Me.lnkToggleSearch.Location = New System.Drawing.Point(0, 0)
		Me.lnkToggleSearch.Name = "lnkToggleSearch"
		Me.lnkToggleSearch.Size = New System.Drawing.Size(260, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.lnkToggleSearch.TabIndex = 10000
		Me.lnkToggleSearch.TabStop = True
		Me.lnkToggleSearch.Text = "Hide Search"
		'
		'pnlViewContainer
		'
		Me.pnlViewContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlViewContainer.Location = New System.Drawing.Point(0, 187)
		Me.pnlViewContainer.Name = "pnlViewContainer"
		Me.pnlViewContainer.Size = New System.Drawing.Size(275, 75)
		Me.pnlViewContainer.TabIndex = 10000
		'
		'pnlHierarchySelector
		'
		Me.pnlHierarchySelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlHierarchySelector.Controls.Add(Me.mHierarchySelector)
		Me.pnlHierarchySelector.Controls.Add(Me.lblHierarchy)
		Me.pnlHierarchySelector.Location = New System.Drawing.Point(0, 0)
		Me.pnlHierarchySelector.Name = "pnlHierarchySelector"
		Me.pnlHierarchySelector.Size = New System.Drawing.Size(280, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.pnlHierarchySelector.TabIndex = 10000
		'
		'mHierarchySelector
		'
		Me.mHierarchySelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.mHierarchySelector.Context = Nothing
		Me.mHierarchySelector.CurrentHierarchy = Nothing
		Me.mHierarchySelector.Location = New System.Drawing.Point(120, 0)
		Me.mHierarchySelector.Name = "mHierarchySelector"
		Me.mHierarchySelector.Size = New System.Drawing.Size(158, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.mHierarchySelector.TabIndex = 10000
		'
		'lblHierarchy
		'
		Me.lblHierarchy.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblHierarchy.Location = New System.Drawing.Point(0, 5)
		Me.lblHierarchy.Name = "lblHierarchy"
		Me.lblHierarchy.Size = New System.Drawing.Size(120, cSEARCH_PANEL_HEIGHT_INACTIVE)
		Me.lblHierarchy.TabIndex = 10000
		Me.lblHierarchy.Text = "Hierarchy"
		'
		'SelUICtrlToolSingleValues
		'
		Me.AllowDrop = True
		Me.Controls.Add(Me.pnlHierarchySelector)
		Me.Controls.Add(Me.pnlViewContainer)
		Me.Controls.Add(Me.pnlSearch)
		Me.Controls.Add(Me.pnlBottom)
		Me.Controls.Add(Me.pnlDateSelector)
		Me.Name = "SelUICtrlToolSingleValues"
		Me.Size = New System.Drawing.Size(280, 289)
		Me.pnlDateSelector.ResumeLayout(False)
		Me.pnlBottom.ResumeLayout(False)
		Me.pnlSearch.ResumeLayout(False)
		Me.grpSearch.ResumeLayout(False)
		Me.pnlHierarchySelector.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents pnlBottom As System.Windows.Forms.Panel
	Friend WithEvents pnlSearch As System.Windows.Forms.Panel
	Friend WithEvents lnkToggleSearch As System.Windows.Forms.LinkLabel
	Friend WithEvents pnlViewContainer As System.Windows.Forms.Panel
	Friend WithEvents grpSearch As System.Windows.Forms.GroupBox
	Friend WithEvents btnStartSearch As System.Windows.Forms.Button
#End Region
	Friend WithEvents mValueHelp3 As SelUICtrlDDBox
	Friend WithEvents cmbAttrib3 As SelUICtrlExtendedCombo
	Friend WithEvents cmdValueHelp As System.Windows.Forms.Button
	Friend WithEvents edtParentNode As System.Windows.Forms.TextBox
	Friend WithEvents mValueHelp2 As SelUICtrlDDBox
	Friend WithEvents mValueHelp1 As SelUICtrlDDBox
	Friend WithEvents cmbAttrib2 As SelUICtrlExtendedCombo
	Friend WithEvents cmbAttrib1 As SelUICtrlExtendedCombo
	Friend WithEvents lblHierarchy As System.Windows.Forms.Label
	Friend WithEvents pnlHierarchySelector As System.Windows.Forms.Panel
	Friend WithEvents mHierarchySelector As SelUICtrlHierarchySelector
	Friend WithEvents lblHierNode As System.Windows.Forms.Label
	Friend WithEvents lblParentNode As System.Windows.Forms.Label
	Friend WithEvents pnlDateSelector As System.Windows.Forms.Panel
	Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
	Friend WithEvents lblDate As System.Windows.Forms.Label
	Friend WithEvents chkVariableHierarchy As System.Windows.Forms.CheckBox
	Friend WithEvents edtVarHierDisplay As System.Windows.Forms.TextBox
	Friend WithEvents picValueHelp As System.Windows.Forms.PictureBox
	Friend WithEvents picVarHier As System.Windows.Forms.PictureBox
	Friend WithEvents ttDialog As System.Windows.Forms.ToolTip
	Friend WithEvents btnVarHier As System.Windows.Forms.Button
	Friend WithEvents cxmMenu As System.Windows.Forms.ContextMenu
	Friend WithEvents lblDirectInput As System.Windows.Forms.Label
	Friend WithEvents edtDirectInput As System.Windows.Forms.TextBox

End Class
