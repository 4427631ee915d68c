Imports com.sap.bi.et.common
Imports System.Windows.Forms
Imports com.sap.bi.et.selector.api

Partial Friend Class SelUICtrlToolVariables
	Inherits SelUICtrlToolBase
	' Control that displays the list of variables.

	#Region "Member Fields"

	' Reference to the variables view control
	Private WithEvents mView As SelUICtrlTableView

	' Reference to the current table rows
	Private pVariables As SelUITableRows

	' The selector to be used to select the variable hierarchy value
	Private pVarHierSelector As ISelSelector

	' The selection to be used to validate the variable hierarchy value
	Private pVarHierValues As ISelFullSelectedValues

	' Notification that the data has been updated whereas the handle was not created
	Private pUpdateInQueue As Boolean = False

	#End Region

	#Region "Events"

	' The event is used to notify that a single selection item has been
	' double clicked by the user
	Public Event SelectionItemDoubleClicked()


	#End Region

	#Region "Properties"

	' Reference to the controller created from the base class
	Public Shadows Property Controller() As SelUIToolVariablesController
		Get
			' Reading the property throws if the base controller is of another type.
			Return CType(mController, SelUIToolVariablesController)
		End Get
		Set(ByVal Value As SelUIToolVariablesController)
			MyBase.Controller = Value
		End Set
	End Property

	#End Region

	#Region "Methods"
	' Asks the controller to reload the variables
	Public Overrides Sub UpdateData()
		If mController IsNot Nothing Then
			mController.UpdateData()
		End If
	End Sub

	' Returns the selection indicated by the tool
	Public Overrides Function GetCurrentSelection(ByRef eErrorValues As ISelFullSelectedValues) As SelUISelection
		Return Controller.GetSelectionFromTableRows(mView.SelectedRows)
	End Function

	Protected Overrides Sub InitFromController()
		lblVariableHierarchy.Text = SELTexts.VariableHierarchy

		' Toolbar can only be visible when the variables maintenance is allowed
		tbVariables.Visible = Controller.AllowVariablesMaintenance

		tbiVarCreate.Tooltip = SELTexts.CreateVariableToolTip
		tbiVarCreate.ImageList = BExSharedImageList.SmallImageList
		tbiVarCreate.ImageIndex = 146

		tbiVarEdit.Tooltip = SELTexts.EditVariableToolTip
		tbiVarEdit.ImageList = BExSharedImageList.SmallImageList
		tbiVarEdit.ImageIndex = 16
		' Edit and Delete start disabled until UpdateToolbar finds a single selected row.
		tbiVarEdit.Enabled = False

		tbiVarDelete.Tooltip = SELTexts.DeleteVariableToolTip
		tbiVarDelete.ImageList = BExSharedImageList.SmallImageList
		tbiVarDelete.ImageIndex = 10
		tbiVarDelete.Enabled = False

		picVarHier.Image = BExSharedImageList.SmallImageList.Images.Item(14)

		InitVariableTypes()
		InitViewControl()
	End Sub

	' Initializes the handlers from the controller of this tool when the controller has changed
	Protected Overrides Sub InitControllerEventHandlers()
		MyBase.InitControllerEventHandlers()
		' The base handlers are registered first. This method runs again whenever the
		' controller changes.
		AddHandler Controller.VariablesLoaded, AddressOf mController_VariablesLoaded
	End Sub

	Protected Overrides Sub OnDisplayModeChanged()
		' A display mode change redraws the rows and the hierarchy text in the new mode.
		mView.ChangeDisplayMode(Controller.DisplayMode, Nothing)
		UpdateVariableHierarchyPanel()
	End Sub

	Private Sub mView_SelectedRowsChanged() Handles mView.SelectedRowsChanged
		UpdateToolbar()
	End Sub

	Private Sub tbiVarCreate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbiVarCreate.Click
		Me.Cursor = SelUIUtil.DisplayBusy()
		OnVariableCreate()
		Me.Cursor = SelUIUtil.DisplayDefault()
	End Sub

	Private Sub tbiVarEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbiVarEdit.Click
		Me.Cursor = SelUIUtil.DisplayBusy()
		OnVariableEdit()
		Me.Cursor = SelUIUtil.DisplayDefault()
	End Sub

	Private Sub tbiVarDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbiVarDelete.Click
		Me.Cursor = SelUIUtil.DisplayBusy()
		OnVariableDelete()
		Me.Cursor = SelUIUtil.DisplayDefault()
	End Sub

	Private Sub cmbVariableType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbVariableType.SelectedIndexChanged
		OnVariableTypeChanged()
	End Sub

	Private Sub mView_ItemsDragDropped() Handles mView.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub mView_RowDoubleClicked() Handles mView.RowDoubleClicked
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	''' <summary>
	''' Moving rows to the right raises the same event as a double click.
	''' </summary>
	Private Sub mView_RowsMovedToRight() Handles mView.RowsMovedToRight
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub btnVarHier_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVarHier.Click
		OnVarHierSelectionInvoked()
	End Sub

	Private Sub picVarHier_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picVarHier.Click
		OnVarHierSelectionInvoked()
	End Sub

	Private Sub mController_VariablesLoaded(ByVal iTableRows As SelUITableRows)
		' Display the variables view
		pVariables = iTableRows
		If (Me.IsHandleCreated) Then
			' Invoke needs a window handle, so a load that arrives before the handle exists
			' only sets a flag. The HandleCreated handler then shows the stored rows, which is
			' why pVariables is assigned before the check.
			Me.Invoke(New delDisplayVariables(AddressOf DisplayVariables))
		Else
			pUpdateInQueue = True
		End If
	End Sub

	Private Sub InitVariableTypes()
		cmbVariableType.Items.Clear()
		If Controller.AllowedVariableTypes IsNot Nothing Then
			Dim varType As SELUIVariableType
			For Each varType In Controller.AllowedVariableTypes
				AddVariableType(varType)
			Next
		End If
		'Hier Sel Default
		If cmbVariableType.Items.Count > 0 Then
			If Not Controller.Context.SelectionObject.PresentationHierarchy Is Nothing AndAlso cmbVariableType.Items.Count > 1 Then
				' Index 1 is the second type added, following the order of
				' AllowedVariableTypes. Index 0 is the first.
				cmbVariableType.SelectedIndex = 1
			Else
				cmbVariableType.SelectedIndex = 0
			End If
		End If

		' If only one type is available, disable the combobox
		If cmbVariableType.Items.Count = 1 Then
			cmbVariableType.Enabled = False
		End If
	End Sub

	Private Sub AddVariableType(ByVal iEntry As SELUIVariableType)
		Dim entry As SelComboBoxEntry
		Select Case iEntry
			Case SELUIVariableType.HierNodeVariables
				entry = New SelComboBoxEntry()
				entry.Key = 2
				entry.Text = "Hierarchy Node Variables"
				entry.Value = SELUIVariableType.HierNodeVariables
				cmbVariableType.Items.Add(entry)
			Case SELUIVariableType.HierarchyVariables
				entry = New SelComboBoxEntry()
				entry.Key = 3
				entry.Text = "Hierarchy Variables"
				entry.Value = SELUIVariableType.HierarchyVariables
				cmbVariableType.Items.Add(entry)
			Case SELUIVariableType.TextVariables
				entry = New SelComboBoxEntry()
				entry.Key = 4
				entry.Text = "Text Variables"
				entry.Value = SELUIVariableType.TextVariables
				cmbVariableType.Items.Add(entry)
			Case SELUIVariableType.FormulaVariables
				entry = New SelComboBoxEntry()
				entry.Key = 5
				entry.Text = "Formula Variables"
				entry.Value = SELUIVariableType.FormulaVariables
				cmbVariableType.Items.Add(entry)
			' None adds no entry. Any type not listed above is shown as characteristic value
			' variables.
			Case SELUIVariableType.None

			Case Else
				entry = New SelComboBoxEntry()
				entry.Key = 1
				entry.Text = "Characteristic Value Variables"
				entry.Value = SELUIVariableType.FlatVariables
				cmbVariableType.Items.Add(entry)
		End Select
	End Sub

	Private Sub InitViewControl()
		mView = New SelUICtrlTableView()
		mView.AllowMultipleSelection = Controller.AllowMultiSelection
		mView.SetColumns(New SelUITableColumn(String.Empty, SELTexts.Name), Nothing)
		mView.Dock = DockStyle.Fill
		' Assigning the WithEvents field mView connects the mView Handles clauses in this
		' class. A new view replaces the old one only if this method runs again.
		pnlViewContainer.Controls.Add(mView)
	End Sub

	Private Sub DisplayVariables()
		' if pdisplaying is already true then its a switching mode call
		' which has triggered the display already, so don't do the same.
		Static pdisplaying As Boolean
		' The Static flag is shared by all calls and guards against a reentrant display while
		' DisplayRows is still running.
		If Not pdisplaying Then
			pdisplaying = True
			mView.DisplayRows(pVariables)
			pdisplaying = False
		End If
	End Sub

	Private Sub OnVariableCreate()
		Controller.VariableEditor.SetRestrictions(False, False)
		' The selection object must implement ISelAttribute, or DirectCast throws.
		Controller.VariableEditor.NewVariable(Controller.VariableTypeForCreation(), DirectCast(Controller.Context.SelectionObject, ISelAttribute).TechName, SELContextFactory.ContextQDIsFilterArea)

		' The loading row stays in place until VariablesLoaded brings the reloaded rows. The
		' caches are cleared first so that the change is read again.
		mView.DisplayLoadingRow()
		Controller.ClearVariables()
		Controller.ClearCache()
		Controller.UpdateData()
	End Sub

	Private Sub OnVariableEdit()
		' Edit and Delete are enabled only when exactly one row is selected, so the row is
		' read at a fixed index.
		Dim lVariable As ISelVariable = CType(mView.SelectedRows.Item(1).Tag, ISelVariable)
		Controller.VariableEditor.SetRestrictions(False, False)
		Controller.VariableEditor.EditVariableByUID(lVariable.Uid)
		Controller.VariableEditor.GetEditorResult(lVariable.Uid, lVariable.TechName, _
												  lVariable.VariableType, lVariable.LongText, _
												  lVariable.IsContextFree, lVariable.ParameterSelection, _
												  lVariable.IsDate, lVariable.IsVersion)
		mView.DisplayLoadingRow()
		Controller.ClearVariables()
		Controller.ClearCache()
		Controller.UpdateData()
	End Sub

	Private Sub OnVariableDelete()
		Dim lVariable As ISelVariable = CType(mView.SelectedRows.Item(1).Tag, ISelVariable)
		Controller.VariableEditor.SetRestrictions(False, False)
		' this might leave the current cached vars invalid, ex. if we auto unassigned some.
		' so just clean up

		If (Controller.VariableEditor.DeleteVariableByUID(lVariable.Uid)) Then
			mView.DisplayLoadingRow()
			Controller.ClearVariables()
			Controller.ClearCache()
			Controller.UpdateData()
		End If
	End Sub

	Private Sub UpdateToolbar()
		' A Nothing collection means no selection. Edit and Delete both require exactly one
		' selected row.
		tbiVarEdit.Enabled = Not mView.SelectedRows Is Nothing AndAlso mView.SelectedRows.Count = 1
		tbiVarDelete.Enabled = Not mView.SelectedRows Is Nothing AndAlso mView.SelectedRows.Count = 1
	End Sub

	Private Sub OnVariableTypeChanged()
		Dim selItem As SelComboBoxEntry = CType(cmbVariableType.SelectedItem, SelComboBoxEntry)
		Controller.CurrentVariableType = CType(selItem.Value, SELUIVariableType)

		UpdateVariableHierarchyPanel()
	End Sub

	Private Sub OnVarHierSelectionInvoked()
		Me.Cursor = SelUIUtil.DisplayBusy
		Try

			' create the selector
			If (pVarHierSelector Is Nothing) Then
				pVarHierSelector = New SelUIHierarchySelector
			End If

			' set selection context
			pVarHierSelector.SelectorContext = Controller.Context

			If Not pVarHierSelector Is Nothing Then
				' The last accepted selection is passed in, so the selector opens with it.
				pVarHierSelector.Selections = pVarHierValues
			End If

			' call the selector
			If (pVarHierSelector.ShowSelector() AndAlso Not pVarHierSelector.Selections Is Nothing AndAlso pVarHierSelector.Selections.Count > 0) Then
				' save current selection
				pVarHierValues = pVarHierSelector.Selections

				Dim selValue As selector.api.ISelFullSelectedValue = pVarHierValues.Item(0)

				' check that we got one value selected
				If (Not selValue.HierNameFlag = SELTLowHighFlag.FlagIsHighKey) AndAlso (Not selValue.HierNameFlag = SELTLowHighFlag.FlagIsBoth) Then

					' no value selected, do nothing
					Return

				End If

				Controller.CurrentVarHierarchyValue = selValue

				' Update the variables pane
				UpdateVariableHierarchyPanel()
			End If
		Finally
			' The cursor is restored even when the selector throws.
			Me.Cursor = SelUIUtil.DisplayDefault
		End Try
	End Sub

	Private Sub UpdateVariableHierarchyPanel()
		pnlBottom.Visible = Controller.VariableHierarchyEnabled
		' The text is rebuilt from the current value in the current display mode.
		edtVarHierDisplay.Text = SelUIGlobal.DisplayText(SelUIUtil.GetVarHierExt(Controller.CurrentVarHierarchyValue), SelUIUtil.GetVarHierText(Controller.CurrentVarHierarchyValue), Controller.DisplayMode, False)
	End Sub

	#End Region

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Private Delegate Sub delDisplayVariables()

	Private Sub SelUICtrlToolVariables_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
		' The rows queued by mController_VariablesLoaded are shown once, and the flag is then
		' cleared.
		If (pUpdateInQueue) Then
			DisplayVariables()
			pUpdateInQueue = False
		End If
	End Sub

End Class
