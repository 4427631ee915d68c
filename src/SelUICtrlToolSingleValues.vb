' Hosts the single-value selection screen as a WinForms control: users pick values from a flat
' table, a hierarchy tree, search-result tables or a calendar, or type them into a direct-input
' box. The controller raises events with loaded rows or nodes, possibly from a worker thread. Each
' handler stores the data in a field and then runs a display method on the UI thread through
' Invoke, or queues that delegate until the window handle exists, when HandleCreated replays it.
' GetCurrentViewControl decides which view is visible and which one GetCurrentSelection reads.
' Panels are stacked vertically, each Top set from the panel above's Bottom plus 3.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.ComponentModel

Partial Friend Class SelUICtrlToolSingleValues
	Inherits SelUICtrlToolBase

	''' <summary>
	''' InitViews creates these view controls only for the view types the controller offers, so any
	''' of them can be Nothing. WithEvents lets the Handles clauses below attach to whichever
	''' instance is assigned.
	''' </summary>
	Private WithEvents pViewAllValues As SelUICtrlTableView
	Private WithEvents pViewFoundValues As SelUICtrlTableView
	Private WithEvents pViewAllNodes As SelUICtrlTreeView
	Private WithEvents pViewFoundNodes As SelUICtrlTableView
	Private WithEvents pViewCalendar As SelUICtrlCalendarView

	''' <summary>
	''' Every view control added through AddViewCtrlToContainer goes in here, so
	''' OnDisplayModeChanged can update all of them and not just the visible one.
	''' </summary>
	Private pViewControls As Collection
	''' <summary>
	''' Holds the last accepted result of the variable-hierarchy dialog; element 0 is treated as the
	''' chosen hierarchy. UpdateVariableHierarchyPanel clears it when variable hierarchies are
	''' switched off.
	''' </summary>
	Private pVarHierValues As com.sap.bi.et.selector.api.ISelFullSelectedValues
	''' <summary>
	''' All-values, found-values and found-nodes deliveries share this field. A later delivery
	''' overwrites it before a queued display method reads it.
	''' </summary>
	Private pValues As SelUITableRows
	Private pNodes As SelUITreeNodes
	Private pChildNodesLoaded As Boolean = False
	Private pInitialLoad As Boolean = False

	''' <summary>
	''' Created on first use in OnVarHierSelectionInvoked and kept afterwards, so the dialog
	''' instance is reused across invocations.
	''' </summary>
	Private pVarHierSelector As com.sap.bi.et.selector.api.ISelSelector

	''' <summary>
	''' Holds at most one pending display call. If several loads arrive before the handle exists,
	''' each replaces the previous one, so only the last is displayed.
	''' </summary>
	Private pDelegateInQueue As System.Delegate = Nothing

	''' <summary>
	''' Pixel heights. The active flat search shows three attribute rows, while the hierarchy search
	''' shows two and is shorter. The inactive height is also used for the hierarchy and date panels
	''' when they are visible.
	''' </summary>
	Private Const cSEARCH_PANEL_HEIGHT_ACTIVE As Integer = 132
	Private Const cSEARCH_PANEL_HEIGHT_INACTIVE As Integer = 21
	Private Const cHIER_SEARCH_PANEL_HEIGHT_ACTIVE As Integer = 108

	Private pParentNodeId As String = String.Empty

	Public Event SelectionItemDoubleClicked()
	Friend Event SearchOnSubmit(ByVal iToSearch As Boolean)
	Friend Event AddOnSubmit(ByVal iAddTo As Boolean)
	Friend Event DateItemDoubleClicked()

	Private Delegate Sub delInitWithSearchView()
	Private Delegate Sub DisplayValuesDelegate(ByVal pValues As SelUITableRows)
	Private Delegate Sub delDisplayValues()
	Private Delegate Sub delDisplayFoundValues()
	Private Delegate Sub delDisplayFoundNodes()
	Private Delegate Sub delDisplayNodes()
	Private Delegate Sub delLongFetchInitiatedCallback()
	Private Delegate Sub delLongFetchCompletedCallback()

	''' <summary>
	''' The getter casts the base class's controller; a controller of any other type makes CType
	''' throw. The setter stores the value through the base property.
	''' </summary>
	Public Property [Controller]() As SelUIToolSingleValuesController
		Get
			Return CType(mController, SelUIToolSingleValuesController)
		End Get
		Set(ByVal Value As SelUIToolSingleValuesController)
			MyBase.Controller = Value
		End Set
	End Property

	''' <summary>
	''' Requires the current view type to be FixValues or Calendar with its control created;
	''' otherwise GetCurrentViewControl returns Nothing and there is nothing to focus.
	''' </summary>
	Public Sub FocusDataView()
		GetCurrentViewControl.Focus()
	End Sub

	Public Overrides Sub UpdateData()
		mController.UpdateData()
	End Sub

	''' <summary>
	''' Text in the direct-input box takes precedence over any selection in the views. The box is
	''' emptied once read, so the same text is not submitted twice. Only that path passes
	''' eErrorValues on to the controller. With no matching view control the result is Nothing.
	''' </summary>
	Public Overrides Function GetCurrentSelection(ByRef eErrorValues As com.sap.bi.et.selector.api.ISelFullSelectedValues) As com.sap.bi.et.selector.BExSelectorDialog.SelUISelection

		Dim lCurrentSelection As SelUISelection
		Dim lSelectedNodes As SelUITreeNodes
		Dim lSelectedRows As SelUITableRows
		Dim lSelectedDates As Collection

		If Not edtDirectInput.Text.Trim = "" Then
			Dim lDirectInput As String
			lDirectInput = edtDirectInput.Text.Trim
			edtDirectInput.Text = ""
			lCurrentSelection = [Controller].GetSelectionFromDirectInput(lDirectInput, eErrorValues)
		ElseIf TypeOf GetCurrentViewControl() Is SelUICtrlTreeView Then
			lSelectedNodes = CType(GetCurrentViewControl(), SelUICtrlTreeView).SelectedNodes
			lCurrentSelection = [Controller].GetSelectionFromTreeNodes(lSelectedNodes)
		ElseIf TypeOf GetCurrentViewControl() Is SelUICtrlTableView Then
			lSelectedRows = CType(GetCurrentViewControl(), SelUICtrlTableView).SelectedRows
			lCurrentSelection = [Controller].GetSelectionFromTableRows(lSelectedRows)
		ElseIf TypeOf GetCurrentViewControl() Is SelUICtrlCalendarView Then
			lSelectedDates = CType(GetCurrentViewControl(), SelUICtrlCalendarView).SelectedDates
			lCurrentSelection = [Controller].GetSelectionFromDateCollection(lSelectedDates)
		Else
			lCurrentSelection = Nothing
		End If

		Return lCurrentSelection

	End Function

	Friend Sub UpdateAttributes()
		InitViewControls()
		ShowCurrentView()
	End Sub

	Private Sub mController_CurrentViewChanged()
		ShowCurrentView()
	End Sub

	Private Sub mController_CurrentHierarchyChanged()
		ShowCurrentHierarchy()
	End Sub

	Private Sub mController_CurrentDateChanged()
		ShowCurrentDate()
	End Sub

	''' <summary>
	''' Invoke runs DisplayAllValues synchronously on the UI thread and blocks the caller until it
	''' finishes. Without a handle Invoke cannot be used, so the delegate waits in pDelegateInQueue
	''' for HandleCreated.
	''' </summary>
	Private Sub mController_AllValuesLoaded(ByVal iValues As SelUITableRows)

		Dim lDelDisplayValues As New delDisplayValues(AddressOf DisplayAllValues)

		pValues = iValues

		If IsHandleCreated Then
			Invoke(lDelDisplayValues)
		Else
			pDelegateInQueue = lDelDisplayValues
		End If

	End Sub

	Private Sub mController_LoadingValuesCompleted()
	End Sub

	''' <summary>
	''' The current view control is read before the thread check. When called off the UI thread, the
	''' method re-invokes itself there. It disables the whole control for the duration of the fetch
	''' and puts a loading placeholder into a table or tree view; the calendar gets none.
	''' </summary>
	Private Sub mController_LongFetchInitiated()
		Dim lCurrentViewControl As Control = GetCurrentViewControl()
		If Me.InvokeRequired Then
			Dim d As New delLongFetchInitiatedCallback(AddressOf mController_LongFetchInitiated)
			Me.Invoke(d, New Object() {})
		Else
			Me.Enabled = False
			OnLongFetchInitiated()
			If TypeOf lCurrentViewControl Is SelUICtrlTableView Then
				CType(lCurrentViewControl, SelUICtrlTableView).DisplayLoadingRow()
			ElseIf TypeOf lCurrentViewControl Is SelUICtrlTreeView Then
				CType(lCurrentViewControl, SelUICtrlTreeView).DisplayLoadingNode()
			End If
		End If
	End Sub

	''' <summary>
	''' Counterpart of mController_LongFetchInitiated: it re-enables the control on the UI thread
	''' once the controller reports the fetch has ended.
	''' </summary>
	Private Sub mController_LongFetchCompleted()
		If Me.InvokeRequired Then
			Dim d As New delLongFetchCompletedCallback(AddressOf mController_LongFetchCompleted)
			Me.Invoke(d, New Object() {})
		Else
			Me.Enabled = True
			OnLongFetchCompleted()
		End If
	End Sub

	Private Sub mController_FoundValuesLoaded(ByVal iValues As SelUITableRows)

		Dim lDelDisplayFoundValues As New delDisplayFoundValues(AddressOf DisplayFoundValues)

		pValues = iValues

		If IsHandleCreated Then
			Invoke(lDelDisplayFoundValues)
		Else
			pDelegateInQueue = lDelDisplayFoundValues
		End If

	End Sub

	''' <summary>
	''' Search hits in a hierarchy arrive as table rows because pViewFoundNodes is a table, not a
	''' tree.
	''' </summary>
	Private Sub mController_FoundNodesLoaded(ByVal iValues As SelUITableRows)

		Dim lDelDisplayFoundNodes As New delDisplayFoundNodes(AddressOf DisplayFoundNodes)

		pValues = iValues

		If IsHandleCreated Then
			Invoke(lDelDisplayFoundNodes)
		Else
			pDelegateInQueue = lDelDisplayFoundNodes
		End If

	End Sub

	Private Sub mController_SearchAttrContextChanged(ByVal pValue As com.sap.bi.et.selector.api.ISelContext, ByVal pIndex As Integer)

		DisplayAttrContext(pValue, pIndex)

	End Sub

	''' <summary>
	''' The nodes, the child flag and the parent id are stored together because DisplayNodes passes
	''' all three to the tree in one call.
	''' </summary>
	Private Sub mController_HierarchyNodesLoaded(ByVal iNodes As SelUITreeNodes, ByVal iChildNodesLoaded As Boolean, ByVal iParentNodeId As String)

		Dim lDelDisplayNodes As New delDisplayNodes(AddressOf DisplayNodes)

		pNodes = iNodes
		pChildNodesLoaded = iChildNodesLoaded
		pParentNodeId = iParentNodeId

		If IsHandleCreated Then
			Invoke(lDelDisplayNodes)
		Else
			pDelegateInQueue = lDelDisplayNodes
		End If

	End Sub

	Private Sub mController_VarHierStateChanged()

		ShowCurrentVariableHierarchy()

	End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Private Sub pViewAllValues_SelectedRowsChanged() Handles pViewAllValues.SelectedRowsChanged
	End Sub

	''' <summary>
	''' Expanding a node that has no loaded children asks the controller for them. The result comes
	''' back later through HierarchyNodesLoaded.
	''' </summary>
	Private Sub pViewAllNodes_NodeExpandedWithoutChildren(ByVal pNode As SelUITreeNode) Handles pViewAllNodes.NodeExpandedWithoutChildren
		[Controller].ReadChildNodes(pNode)
	End Sub

	''' <summary>
	''' Double-clicks and move-to-right actions in every tree and table view raise the same
	''' SelectionItemDoubleClicked event, so listeners handle them all alike.
	''' </summary>
	Private Sub pViewAllNodes_NodeDoubleClicked() Handles pViewAllNodes.NodeDoubleClicked
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewAllNodes_NodesMovedToRight() Handles pViewAllNodes.NodesMovedToRight
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewAllValues_RowDoubleClicked() Handles pViewAllValues.RowDoubleClicked
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewAllValues_RowsMovedToRight() Handles pViewAllValues.RowsMovedToRight
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewFoundNodes_RowDoubleClicked() Handles pViewFoundNodes.RowDoubleClicked
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewFoundNodes_RowsMovedToRight() Handles pViewFoundNodes.RowsMovedToRight
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewFoundValues_RowDoubleClicked() Handles pViewFoundValues.RowDoubleClicked
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	Private Sub pViewFoundValues_RowsMovedToRight() Handles pViewFoundValues.RowsMovedToRight
		RaiseEvent SelectionItemDoubleClicked()
	End Sub

	''' <summary>
	''' The calendar raises its own DateItemDoubleClicked event instead of
	''' SelectionItemDoubleClicked.
	''' </summary>
	Private Sub pViewCalendar_DateDoubleClicked() Handles pViewCalendar.ItemDoubleClicked
		RaiseEvent DateItemDoubleClicked()
	End Sub

	Private Sub lnkToggleSearch_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkToggleSearch.LinkClicked
		OnToggleSearchDisplay()
	End Sub

	''' <summary>
	''' After the new hierarchy is passed to the controller, focus is put back on the selector.
	''' </summary>
	Private Sub mHierarchySelector_SelectedHierarchyChanged() Handles mHierarchySelector.SelectedHierarchyChanged
		OnHierarchyChanged()
		mHierarchySelector.Focus()
	End Sub

	''' <summary>
	''' All three attribute combos share one handler, which re-reads all three selections each time.
	''' </summary>
	Private Sub cmbAttrib1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAttrib1.SelectedIndexChanged
		OnSearchAttributeChanged()
	End Sub

	Private Sub cmbAttrib2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAttrib2.SelectedIndexChanged
		OnSearchAttributeChanged()
	End Sub

	Private Sub cmbAttrib3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAttrib3.SelectedIndexChanged
		OnSearchAttributeChanged()
	End Sub

	Private Sub btnStartSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSearch.Click
		OnSearchInitiated()
	End Sub

	''' <summary>
	''' The busy cursor is shown while the controller looks up the search parent node, then the
	''' default cursor is restored.
	''' </summary>
	Private Sub cmdValueHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValueHelp.Click
		Cursor = SelUIUtil.DisplayBusy()
		OnParentNodeRequested()
		Cursor = SelUIUtil.DisplayDefault()
	End Sub

	Private Sub picValueHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picValueHelp.Click
		Cursor = SelUIUtil.DisplayBusy()
		OnParentNodeRequested()
		Cursor = SelUIUtil.DisplayDefault()
	End Sub

	Private Sub dtpDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDate.ValueChanged
		OnDateChanged()
	End Sub

	Private Sub chkVariableHierarchy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVariableHierarchy.CheckedChanged
		OnVarHierStateChanged()
	End Sub

	Private Sub btnVarHier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVarHier.Click
		OnVarHierSelectionInvoked()
	End Sub

	Private Sub picVarHier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picVarHier.Click
		OnVarHierSelectionInvoked()
	End Sub

	Private Sub pViewAllNodes_ItemsDragDropped() Handles pViewAllNodes.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub pViewAllValues_ItemsDragDropped() Handles pViewAllValues.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub pViewFoundNodes_ItemsDragDropped() Handles pViewFoundNodes.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub pViewFoundValues_ItemsDragDropped() Handles pViewFoundValues.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub pViewCalendar_ItemsDragDropped() Handles pViewCalendar.ItemsDragDropped
		OnItemsDragDropped()
	End Sub

	Private Sub SelUICtrlToolSingleValues_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
		OnItemsDragDropped()
	End Sub

	''' <summary>
	''' SearchOnSubmit tells listeners whether focus is inside the search group: True on enter,
	''' False on leave. AddOnSubmit does the same for the direct-input box.
	''' </summary>
	Private Sub grpSearch_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpSearch.Enter
		RaiseEvent SearchOnSubmit(True)
	End Sub

	Private Sub grpSearch_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpSearch.Leave
		RaiseEvent SearchOnSubmit(False)
	End Sub

	Private Sub edtDirectInput_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtDirectInput.Enter
		RaiseEvent AddOnSubmit(True)
	End Sub

	Private Sub edtDirectInput_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtDirectInput.Leave
		RaiseEvent AddOnSubmit(False)
	End Sub

	''' <summary>
	''' Only writes the new hierarchy to the controller. The views follow through
	''' mController_CurrentHierarchyChanged when the controller raises that event.
	''' </summary>
	Private Sub OnHierarchyChanged()
		[Controller].CurrentHierarchy = mHierarchySelector.CurrentHierarchy()
	End Sub

	Private Sub OnDateChanged()
		[Controller].CurrentDate = dtpDate.Value()
	End Sub

	''' <summary>
	''' Only flips the flag. GetCurrentViewControl and UpdateSearchPanel both read it to choose the
	''' view and the panel height.
	''' </summary>
	Private Sub OnToggleSearchDisplay()
		[Controller].SearchIsActive = Not [Controller].SearchIsActive
	End Sub

	Private Sub OnLoadingValuesFinished(ByVal iSender As Object, ByVal iEvents As EventArgs)
		OnToggleSearchDisplay()
	End Sub

	''' <summary>
	''' Always hands the controller a three-element array in combo order. An entry is Nothing when
	''' its combo has no selection, and tooltips are set only for non-Nothing entries.
	''' </summary>
	Private Sub OnSearchAttributeChanged()
		Const cAttrListSize As Integer = 4
		Dim lAttrib1 As SelUIAttribute
		Dim lAttrib2 As SelUIAttribute
		Dim lAttrib3 As SelUIAttribute
		Dim lAttribs(cAttrListSize - 1) As SelUIAttribute

		lAttrib1 = CType(cmbAttrib1.SelectedItem, SelUIAttribute)
		lAttrib2 = CType(cmbAttrib2.SelectedItem, SelUIAttribute)
		lAttrib3 = CType(cmbAttrib3.SelectedItem, SelUIAttribute)

		lAttribs = New SelUIAttribute() {lAttrib1, lAttrib2, lAttrib3}
		[Controller].CurrentSearchAttributes = lAttribs

		If Not lAttrib1 Is Nothing Then ttDialog.SetToolTip(cmbAttrib1, lAttrib1.Caption)
		If Not lAttrib2 Is Nothing Then ttDialog.SetToolTip(cmbAttrib2, lAttrib2.Caption)
		If Not lAttrib3 Is Nothing Then ttDialog.SetToolTip(cmbAttrib3, lAttrib3.Caption)
	End Sub

	''' <summary>
	''' Builds the three search selections by position. Slots 0 and 2 always come from the first and
	''' third value helps. Slot 1 comes from the second value help only for a flat list; in
	''' hierarchy search that control is hidden, so the controller's existing slot 1 is kept.
	''' </summary>
	Private Sub OnSearchInitiated()
		Const cSearchContextNodeAttr1Position As Integer = 1
		Dim lSelection(2) As com.sap.bi.et.selector.api.ISelFullSelectedValues
		Dim lIsSearchAllowed As Boolean = True

		' Upper bound 2 gives three elements, indices 0 to 2.
		lSelection = New com.sap.bi.et.selector.api.SelSelectedValues(2) {}
		lSelection(0) = mValueHelp1.Selections

		If [Controller].CurrentHierarchy.IsFlatList() Then
			lSelection(cSearchContextNodeAttr1Position) = mValueHelp2.Selections
		Else
			lSelection(cSearchContextNodeAttr1Position) = [Controller].CurrentSearchSelections(cSearchContextNodeAttr1Position)
		End If
		lSelection(2) = mValueHelp3.Selections

		[Controller].CurrentSearchSelections = lSelection

		If [Controller].CurrentHierarchy.IsFlatList() Then
			' IsSearchAllowed returns True only when every current condition's operator is
			' permitted. Otherwise it has already shown an error and no reload happens.
			lIsSearchAllowed = IsSearchAllowed()
		End If

		If lIsSearchAllowed Then [Controller].UpdateData()

	End Sub

	''' <summary>
	''' If the controller returns no node, the parent-node text box is left unchanged.
	''' </summary>
	Private Sub OnParentNodeRequested()
		Dim lParentNode As ISelUISelectionItem
		lParentNode = [Controller].GetSearchParentNode()
		If Not lParentNode Is Nothing Then
			edtParentNode.Text = SelUIGlobal.DisplayText(lParentNode.Key, lParentNode.Text, _
			 [Controller].DisplayMode, False)
		End If
	End Sub

	Private Sub OnVarHierStateChanged()
		[Controller].VariableHierarchyActive = chkVariableHierarchy.Checked
	End Sub

	''' <summary>
	''' The dialog is seeded with the controller's context and the previous selections. Its result
	''' is used only if ShowSelector returns True and at least one selection is present. An empty
	''' hierarchy name unchecks the checkbox and clears the display. Otherwise the name is shown and
	''' stored in the controller. If the name flag is Single, the first matching controller
	''' hierarchy becomes current.
	''' </summary>
	Private Sub OnVarHierSelectionInvoked()

		Dim lSelectedVarHier As com.sap.bi.et.selector.api.ISelFullSelectedValue

		Try
			Cursor = SelUIUtil.DisplayBusy()

			If pVarHierSelector Is Nothing Then
				pVarHierSelector = New SelUIHierarchySelector()
			End If

			pVarHierSelector.SelectorContext = [Controller].Context
			If Not pVarHierValues Is Nothing Then
				pVarHierSelector.Selections = pVarHierValues
			End If

			If (pVarHierSelector.ShowSelector AndAlso Not pVarHierSelector.Selections Is Nothing AndAlso pVarHierSelector.Selections.Count > 0) Then

				pVarHierValues = pVarHierSelector.Selections
				lSelectedVarHier = pVarHierValues(0)

				If lSelectedVarHier.HierName Is Nothing OrElse Trim(lSelectedVarHier.HierName) = "" Then
					chkVariableHierarchy.Checked = False
					edtVarHierDisplay.Text = ""
				Else
					edtVarHierDisplay.Text = SelUIGlobal.DisplayText(SelUIUtil.GetVarHierExt(lSelectedVarHier), SelUIUtil.GetVarHierText(lSelectedVarHier), [Controller].DisplayMode, False)
					[Controller].CurrentVarHierarchy = lSelectedVarHier
					If lSelectedVarHier.HierNameFlag = com.sap.bi.et.selector.api.SELTLowHighFlag.[Single] Then
						For Each lHier As SelUIHierarchy In [Controller].Hierarchies
							If [Controller].IsVarHierSameAsActiveHier(lSelectedVarHier, lHier) Then
								[Controller].CurrentHierarchy = lHier
								' Exit Sub inside the Try still runs the Finally block, so the
								' cursor is reset on this path too.
								Exit Sub
							End If
						Next
					End If
				End If
			End If
		Finally
			Cursor = SelUIUtil.DisplayDefault()
		End Try
	End Sub

	''' <summary>
	''' The sender must be the menu item built in InitializeContextMenu. Its check mark is synced to
	''' the toggled flag before the data is reloaded with the new filter.
	''' </summary>
	Private Sub OnShowOnlyAuthorizedValues(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs)
		[Controller].OnlyAuthorizedValues = Not [Controller].OnlyAuthorizedValues
		CType(iSender, MenuItem).Checked = [Controller].OnlyAuthorizedValues
		[Controller].UpdateData()
	End Sub

	Private Sub Init()

		InitTexts()
		InitToolTips()
		InitImages()

	End Sub

	Private Sub InitTexts()
		lblHierNode.Text = com.sap.bi.et.selector.api.SELTexts.HierarchyNode
		lblParentNode.Text = com.sap.bi.et.selector.api.SELTexts.ParentNode
		lblHierarchy.Text = com.sap.bi.et.selector.api.SELTexts.Hierarchy
		chkVariableHierarchy.Text = com.sap.bi.et.selector.api.SELTexts.VariableHierarchy
		lblDirectInput.Text = com.sap.bi.et.selector.api.SELTexts.DirectInput

	End Sub

	Private Sub InitToolTips()
		ttDialog.SetToolTip(cmbAttrib1, cmbAttrib1.SelectedText)
		ttDialog.SetToolTip(cmbAttrib2, cmbAttrib2.SelectedText)
		ttDialog.SetToolTip(cmbAttrib3, cmbAttrib3.SelectedText)

		ttDialog.SetToolTip(btnStartSearch, com.sap.bi.et.selector.api.SELTexts.StartSearchToolTip)
	End Sub

	Private Sub InitImages()
		' Both pictures take the same entry of the shared small image list.
		picValueHelp.Image = com.sap.bi.et.common.BExSharedImageList.SmallImageList.Images(14)
		picVarHier.Image = com.sap.bi.et.common.BExSharedImageList.SmallImageList.Images(14)
	End Sub

	''' <summary>
	''' Subscribes with AddHandler rather than Handles because the base class's controller field is
	''' not declared with this controller type. The base class's subscriptions are made first.
	''' </summary>
	Protected Overrides Sub InitControllerEventHandlers()
		MyBase.InitControllerEventHandlers()
		AddHandler [Controller].CurrentViewChanged, AddressOf mController_CurrentViewChanged
		AddHandler [Controller].CurrentHierarchyChanged, AddressOf mController_CurrentHierarchyChanged
		AddHandler [Controller].CurrentDateChanged, AddressOf mController_CurrentDateChanged
		AddHandler [Controller].AllValuesLoaded, AddressOf mController_AllValuesLoaded
		AddHandler [Controller].FoundValuesLoaded, AddressOf mController_FoundValuesLoaded
		AddHandler [Controller].FoundNodesLoaded, AddressOf mController_FoundNodesLoaded
		AddHandler [Controller].HierarchyNodesLoaded, AddressOf mController_HierarchyNodesLoaded
		AddHandler [Controller].SearchAttrContextChanged, AddressOf mController_SearchAttrContextChanged
		AddHandler [Controller].VarHierStateChanged, AddressOf mController_VarHierStateChanged
		AddHandler [Controller].LoadingValuesCompleted, AddressOf mController_LoadingValuesCompleted
		AddHandler [Controller].LongFetchInitiated, AddressOf mController_LongFetchInitiated
		AddHandler [Controller].LongFetchCompleted, AddressOf mController_LongFetchCompleted
	End Sub

	''' <summary>
	''' The order matters. InitViews must create the view controls before InitViewControls sets
	''' their columns. InitHierarchies places the date panel under the hierarchy panel. InitDate
	''' places the search panel under the date panel. ShowCurrentView then places the view container
	''' under the search panel. Reordering these calls breaks that layout chain.
	''' </summary>
	Protected Overrides Sub InitFromController()
		pnlDateSelector.Height = 0
		pInitialLoad = True
		Init()
		InitViews()
		InitViewControls()
		InitHierarchies()
		InitDate()
		InitSearch()
		ShowCurrentView()
		InitTabOrder()
	End Sub

	''' <summary>
	''' TabIndex orders controls within their own parent. Panels use hundreds, and their children
	''' use numbers just above their parent's, such as 121 to 128 inside the search group.
	''' </summary>
	Private Sub InitTabOrder()
		pnlHierarchySelector.TabIndex = 100
		pnlSearch.TabIndex = 110
		lnkToggleSearch.TabIndex = 111
		grpSearch.TabIndex = 120
		cmbAttrib1.TabIndex = 121
		mValueHelp1.TabIndex = 122
		cmbAttrib2.TabIndex = 123
		mValueHelp2.TabIndex = 124
		cmbAttrib3.TabIndex = 125
		mValueHelp3.TabIndex = 126
		edtParentNode.TabIndex = 127
		cmdValueHelp.TabIndex = 128
		btnStartSearch.TabIndex = 140
		pnlViewContainer.TabIndex = 200
		pnlBottom.TabIndex = 300
		edtDirectInput.TabIndex = 301
		chkVariableHierarchy.TabIndex = 310
		edtVarHierDisplay.TabIndex = 311
		btnVarHier.TabIndex = 312
	End Sub

	''' <summary>
	''' Table views receive both the display mode and the text type; trees receive only the mode,
	''' and the calendar is not updated. The variable-hierarchy text is rebuilt only while that
	''' feature is active. The hierarchy selector is refreshed only if the selection object has
	''' hierarchies.
	''' </summary>
	Protected Overrides Sub OnDisplayModeChanged()
		Dim lControl As Control

		For Each lControl In pViewControls
			If TypeOf lControl Is SelUICtrlTableView Then
				CType(lControl, SelUICtrlTableView).ChangeDisplayMode([Controller].DisplayMode, [Controller].DisplayTextType)
			ElseIf TypeOf lControl Is SelUICtrlTreeView Then
				CType(lControl, SelUICtrlTreeView).ChangeDisplayMode([Controller].DisplayMode)
			End If
		Next

		If [Controller].VariableHierarchyActive Then
			ChangeVarHierDisplay()
		End If

		If [Controller].Context.SelectionObject.Hierarchies.Count > 0 Then
			mHierarchySelector.ChangeDisplayMode([Controller].Context.SelectionObject, [Controller].DisplayMode)
		End If
	End Sub

	''' <summary>
	''' Rewrites the text only when the field already shows something, so an empty field stays
	''' empty.
	''' </summary>
	Private Sub ChangeVarHierDisplay()
		If Len(edtVarHierDisplay.Text) > 0 Then
			edtVarHierDisplay.Text = SelUIGlobal.DisplayText(SelUIUtil.GetVarHierExt([Controller].CurrentVarHierarchy), _
			 SelUIUtil.GetVarHierText([Controller].CurrentVarHierarchy), [Controller].DisplayMode, False)
		End If
	End Sub

	''' <summary>
	''' A FixValues view creates four controls: the all-values table, the all-nodes tree, the
	''' found-values table and the found-nodes table. Tables follow the characteristic's value
	''' multiplicity and trees its hierarchy multiplicity. A Calendar view creates the calendar plus
	''' a tree. All start hidden until ShowCurrentViewControl reveals one.
	''' </summary>
	Private Sub InitViews()
		Dim lView As SelUIView

		pViewControls = New Collection

		For Each lView In [Controller].Views
			Select Case lView.ViewType
				Case SelUIViewType.FixValues
					pViewAllValues = New SelUICtrlTableView
					pViewAllValues.AllowMultipleSelection = [Controller].Characteristic.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.Multiple
					pViewAllValues.ContextMenu = cxmMenu
					pViewAllValues.Visible = False
					' InitializeContextMenu clears the menu before adding its single item, so
					' calling it again does not duplicate entries.
					InitializeContextMenu()
					AddViewCtrlToContainer(pViewAllValues)
					pViewAllNodes = New SelUICtrlTreeView
					pViewAllNodes.AllowMultiSelection = [Controller].Characteristic.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.Multiple
					pViewAllNodes.Visible = False
					AddViewCtrlToContainer(pViewAllNodes)
					pViewFoundValues = New SelUICtrlTableView
					pViewFoundValues.AllowMultipleSelection = [Controller].Characteristic.ValueMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.Multiple
					pViewFoundValues.Visible = False
					AddViewCtrlToContainer(pViewFoundValues)
					pViewFoundNodes = New SelUICtrlTableView
					pViewFoundNodes.AllowMultipleSelection = [Controller].Characteristic.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.Multiple
					pViewFoundNodes.Visible = False
					AddViewCtrlToContainer(pViewFoundNodes)
				Case SelUIViewType.Calendar
					pViewCalendar = New SelUICtrlCalendarView
					pViewCalendar.Visible = False
					pViewCalendar.Culture = SelUIUtil.getCultureInfo([Controller].Context)
					AddViewCtrlToContainer(pViewCalendar)
					pViewAllNodes = New SelUICtrlTreeView
					pViewAllNodes.AllowMultiSelection = [Controller].Characteristic.HierMultiplicity = com.sap.bi.et.selector.api.SELTMultiplicity.Multiple
					pViewAllNodes.Visible = False
					AddViewCtrlToContainer(pViewAllNodes)
			End Select
		Next

	End Sub

	''' <summary>
	''' Each table gets a key column built from the characteristic's technical name and display
	''' text. The value tables also get the visible attribute columns, while the found-nodes table
	''' gets the key column only. UpdateAttributes calls this again, so attribute visibility changes
	''' are picked up, and ShowCurrentView is needed afterwards because everything is hidden here.
	''' </summary>
	Private Sub InitViewControls()

		Dim lColumn As SelUITableColumn

		If Not pViewAllValues Is Nothing Then
			With [Controller].Characteristic
				lColumn = New SelUITableColumn(.TechName, .DisplayText)
			End With
			pViewAllValues.SetColumns(lColumn, GetDisplayColumns)
			pViewAllValues.Visible = False
		End If
		If Not pViewFoundValues Is Nothing Then
			With [Controller].Characteristic
				lColumn = New SelUITableColumn(.TechName, .DisplayText)
			End With
			pViewFoundValues.SetColumns(lColumn, GetDisplayColumns)
			pViewFoundValues.Visible = False
		End If
		If Not pViewFoundNodes Is Nothing Then
			With [Controller].Characteristic
				lColumn = New SelUITableColumn(.TechName, .DisplayText)
			End With
			pViewFoundNodes.SetColumns(lColumn, Nothing)
			pViewFoundNodes.Visible = False
		End If
		If Not pViewCalendar Is Nothing Then
			pViewCalendar.Visible = False
		End If
		mValueHelp1.ValidateUserEntries = False
		mValueHelp2.ValidateUserEntries = False
		mValueHelp3.ValidateUserEntries = False
	End Sub

	''' <summary>
	''' Only visible attributes become columns, in the characteristic's attribute order. For
	''' example, a visible attribute A and a hidden attribute B give one column, A.
	''' </summary>
	Private Function GetDisplayColumns() As SelUITableColumns
		Dim lColumns As New SelUITableColumns
		Dim lColumn As SelUITableColumn
		Dim lAttribute As com.sap.bi.et.selector.api.ISelAttribute
		For Each lAttribute In [Controller].Characteristic.Attributes
			If lAttribute.Visible Then
				lColumn = New SelUITableColumn(lAttribute.TechName, lAttribute.DisplayText)
				lColumns.Add(lColumn)
			End If
			lAttribute = Nothing
		Next
		Return lColumns
	End Function

	''' <summary>
	''' Every view fills the same container area, so only Visible and BringToFront decide which one
	''' the user sees.
	''' </summary>
	Private Sub AddViewCtrlToContainer(ByVal lControl As Control)
		pnlViewContainer.Controls.Add(lControl)
		lControl.Dock = DockStyle.Fill
		pViewControls.Add(lControl, Nothing)
	End Sub

	''' <summary>
	''' The hierarchy selector is shown only with more than one hierarchy. With none or one it
	''' collapses to height 0, so the date panel moves up to 3 pixels below it.
	''' </summary>
	Private Sub InitHierarchies()
		mHierarchySelector.Context = New SelUIHierarchySelectorContext([Controller].Hierarchies, False)
		mHierarchySelector.CurrentHierarchy = [Controller].CurrentHierarchy
		If [Controller].Hierarchies.Count > 1 Then
			pnlHierarchySelector.Visible = True
			pnlHierarchySelector.Height = cSEARCH_PANEL_HEIGHT_INACTIVE
		Else
			pnlHierarchySelector.Visible = False
			pnlHierarchySelector.Height = 0
		End If
		pnlDateSelector.Top = pnlHierarchySelector.Bottom + 3
	End Sub

	''' <summary>
	''' The date panel collapses the same way when the date is not visible, and the search panel is
	''' then positioned under it.
	''' </summary>
	Private Sub InitDate()
		If [Controller].DateVisible Then
			pnlDateSelector.Visible = True
			pnlDateSelector.Height = cSEARCH_PANEL_HEIGHT_INACTIVE
		Else
			pnlDateSelector.Visible = False
			pnlDateSelector.Height = 0
		End If
		UpdateDatePanel()
		pnlSearch.Top = pnlDateSelector.Bottom + 3
	End Sub

	''' <summary>
	''' The view is switched first, then the search, variable-hierarchy and direct-input panels are
	''' laid out. Direct input comes last because it can hide controls that the variable-hierarchy
	''' update has shown.
	''' </summary>
	Private Sub ShowCurrentView()
		ShowCurrentViewControl()
		UpdateSearchPanel()
		UpdateVariableHierarchyPanel()
		UpdateDirectInputPanel()
	End Sub

	''' <summary>
	''' RefreshSearch asks the controller to refresh the attribute contexts, which come back through
	''' SearchAttrContextChanged. The view control is switched last, after the panels match the new
	''' hierarchy.
	''' </summary>
	Private Sub ShowCurrentHierarchy()
		mHierarchySelector.CurrentHierarchy = [Controller].CurrentHierarchy
		UpdateDatePanel()
		UpdateVariableHierarchyPanel()
		UpdateDirectInputPanel()
		RefreshSearch()
		ShowCurrentViewControl()
	End Sub

	Private Sub ShowCurrentVariableHierarchy()
		UpdateVariableHierarchyPanel()
	End Sub

	Private Sub ShowCurrentDate()
		UpdateDatePanel()
	End Sub

	''' <summary>
	''' Hides every child of the container, not only the registered views, and then shows the
	''' current view on top.
	''' </summary>
	Private Sub ShowCurrentViewControl()
		For Each lControl As Control In pnlViewContainer.Controls
			lControl.Visible = False
		Next
		GetCurrentViewControl.BringToFront()
		GetCurrentViewControl.Visible = True
	End Sub

	''' <summary>
	''' Decision table: for FixValues, search state and flat-list choose among four controls. For
	''' example, search active with a hierarchy gives pViewFoundNodes. For Calendar, the search
	''' state is ignored: a flat list gives the calendar and a hierarchy gives the tree. Any other
	''' view type returns Nothing.
	''' </summary>
	Private Function GetCurrentViewControl() As Control
		Select Case [Controller].CurrentView.ViewType
			Case SelUIViewType.FixValues
				If [Controller].SearchIsActive Then
					If [Controller].CurrentHierarchy.IsFlatList() Then
						Return pViewFoundValues
					Else
						Return pViewFoundNodes
					End If
				Else
					If [Controller].CurrentHierarchy.IsFlatList() Then
						Return pViewAllValues
					Else
						Return pViewAllNodes
					End If
				End If
			Case SelUIViewType.Calendar
				If [Controller].CurrentHierarchy.IsFlatList() Then
					Return pViewCalendar
				Else
					Return pViewAllNodes
				End If
			Case Else
				Return Nothing
		End Select
	End Function

	Private Sub RefreshSearch()
		UpdateSearchPanel()
		[Controller].RefreshSearchAttrContexts()
	End Sub

	''' <summary>
	''' The combos are filled only while empty, with the same attributes in each. Setting
	''' SelectedItem raises SelectedIndexChanged, which sends the current three selections to the
	''' controller. The first of these events fires before the second and third combos are set, so
	''' its array has Nothing entries. GetInitialSearchAttributes must return at least three
	''' elements.
	''' </summary>
	Private Sub InitSearch()
		If [Controller].CurrentView.SupportsSearch Then
			If [Controller].CurrentHierarchy.IsFlatList() Then
				If cmbAttrib1.Items.Count = 0 Then
					Dim lAttrib As SelUIAttribute
					For Each lAttrib In [Controller].SearchAttributes
						cmbAttrib1.Items.Add(lAttrib)
						cmbAttrib2.Items.Add(lAttrib)
						cmbAttrib3.Items.Add(lAttrib)
					Next
					Dim lInitialAttributes() As SelUIAttribute
					lInitialAttributes = [Controller].GetInitialSearchAttributes
					cmbAttrib1.SelectedItem = lInitialAttributes(0)
					cmbAttrib2.SelectedItem = lInitialAttributes(1)
					cmbAttrib3.SelectedItem = lInitialAttributes(2)
				End If
			Else
				[Controller].RefreshSearchAttrContexts()
			End If
		End If
	End Sub

	''' <summary>
	''' The non-short-circuit And evaluates both conditions. When search is not allowed, the hidden
	''' panel still keeps the inactive height. The view container then fills the space from 3 pixels
	''' below the search panel to 3 pixels above the bottom panel. For example, a search panel at
	''' Top 48 with height 132 and a bottom panel at Top 400 give a container top of 183 and height
	''' of 214.
	''' </summary>
	Private Sub UpdateSearchPanel()
		If [Controller].CurrentView.SupportsSearch And [Controller].SearchIsAllowed Then
			pnlSearch.Visible = True
			If [Controller].SearchIsActive Then
				UpdateHierSearchPanel([Controller].CurrentHierarchy.IsFlatList())
			Else
				pnlSearch.Height = cSEARCH_PANEL_HEIGHT_INACTIVE
			End If
		Else
			pnlSearch.Visible = False
			pnlSearch.Height = 0
		End If
		If Not [Controller].SearchIsAllowed Then
			pnlSearch.Height = cSEARCH_PANEL_HEIGHT_INACTIVE
		End If
		pnlViewContainer.Top = pnlSearch.Bottom + 3
		pnlViewContainer.Height = pnlBottom.Top() - pnlViewContainer.Top() - 3
		If [Controller].SearchIsActive Then
			lnkToggleSearch.Text = com.sap.bi.et.selector.api.SELTexts.HideSearch
			grpSearch.Visible = True
		Else
			lnkToggleSearch.Text = com.sap.bi.et.selector.api.SELTexts.[Search]
			grpSearch.Visible = False
		End If
		' Runs on every layout update; the guard inside InitSearch keeps the combos from being
		' filled more than once.
		InitSearch()
	End Sub

	''' <summary>
	''' In a flat list the start button sits under the third value help and the panel is 132 high;
	''' in a hierarchy it sits under the second value help at 108. The group box is 18 pixels
	''' shorter, for example 132 - 18 = 114. Attribute combos belong to flat search, and parent-node
	''' controls to hierarchy search.
	''' </summary>
	Private Sub UpdateHierSearchPanel(ByVal iIsFlatList As Boolean)
		Dim lIsFlatList As Boolean = iIsFlatList
		If iIsFlatList Then
			btnStartSearch.Top = mValueHelp3.Top + mValueHelp3.Height + 3
			pnlSearch.Height = cSEARCH_PANEL_HEIGHT_ACTIVE
		Else
			btnStartSearch.Top = mValueHelp2.Top + mValueHelp2.Height + 3
			pnlSearch.Height = cHIER_SEARCH_PANEL_HEIGHT_ACTIVE
		End If
		grpSearch.Height = pnlSearch.Height - 18
		cmbAttrib1.Visible = lIsFlatList
		cmbAttrib2.Visible = lIsFlatList
		cmbAttrib3.Visible = lIsFlatList
		mValueHelp2.Visible = lIsFlatList
		mValueHelp3.Visible = lIsFlatList

		lblHierNode.Visible = Not lIsFlatList
		lblParentNode.Visible = Not lIsFlatList
		cmdValueHelp.Visible = Not lIsFlatList
		picValueHelp.Visible = Not lIsFlatList
		edtParentNode.Visible = Not lIsFlatList

	End Sub

	Private Sub UpdateDatePanel()
		dtpDate.Value = [Controller].CurrentDate
		dtpDate.Enabled = [Controller].DateEnabled
	End Sub

	''' <summary>
	''' The bottom panel and checkbox follow whether the feature is enabled. While it is active, the
	''' checkbox shows whether the stored variable hierarchy matches the current hierarchy;
	''' switching it off discards the stored selection and text. An empty display while active falls
	''' back to the current hierarchy's caption.
	''' </summary>
	Private Sub UpdateVariableHierarchyPanel()

		pnlBottom.Visible = [Controller].VariableHierarchyEnabled
		chkVariableHierarchy.Visible = [Controller].VariableHierarchyEnabled

		If [Controller].VariableHierarchyActive Then
			If Not pVarHierValues Is Nothing AndAlso pVarHierValues.Count > 0 Then
				chkVariableHierarchy.Checked = [Controller].IsVarHierSameAsActiveHier(pVarHierValues(0), [Controller].CurrentHierarchy)
			End If
		Else
			If Not pVarHierValues Is Nothing Then pVarHierValues.Clear()
			edtVarHierDisplay.Text = ""
		End If
		edtVarHierDisplay.Visible = [Controller].VariableHierarchyActive
		If edtVarHierDisplay.Text = "" AndAlso [Controller].VariableHierarchyActive Then edtVarHierDisplay.Text = [Controller].CurrentHierarchy.Caption
		btnVarHier.Visible = [Controller].VariableHierarchyActive
		picVarHier.Visible = [Controller].VariableHierarchyActive
		If [Controller].VariableHierarchyActive Then
			picVarHier.BringToFront()
			picVarHier.Refresh()
		End If
	End Sub

	''' <summary>
	''' Applies only when the value source is not hierarchy metadata and the selection object allows
	''' direct input; the And evaluates both conditions. When enabled, it shows the bottom panel and
	''' hides the variable-hierarchy display controls set just before by
	''' UpdateVariableHierarchyPanel.
	''' </summary>
	Private Sub UpdateDirectInputPanel()
		If Not TypeOf ([Controller].Context.ValueSource) Is com.sap.bi.et.selector.api.SelHierMetaData And [Controller].Context.SelectionObject.AllowDirectInput Then
			If [Controller].DirectInputEnabled Then
				pnlBottom.Visible = True
				lblDirectInput.Visible = True
				edtDirectInput.Visible = True
				edtVarHierDisplay.Visible = False
				btnVarHier.Visible = False
				picVarHier.Visible = False
			Else
				lblDirectInput.Visible = False
				edtDirectInput.Visible = False
			End If
		End If
	End Sub

	''' <summary>
	''' The Static flag belongs to this instance and blocks re-entry while DisplayRows runs on the
	''' UI thread. A call that arrives during that time is dropped, not deferred.
	''' </summary>
	Private Sub DisplayAllValues()
		Static mIsDisplayAllValuesLocked As Boolean
		If Not mIsDisplayAllValuesLocked Then
			mIsDisplayAllValuesLocked = True
			pViewAllValues.DisplayRows(Me.pValues)
			mIsDisplayAllValuesLocked = False
		End If
	End Sub

	Private Sub DisplayFoundValues()
		Static mIsDisplayFoundValuesLocked As Boolean
		If Not mIsDisplayFoundValuesLocked Then
			mIsDisplayFoundValuesLocked = True
			pViewFoundValues.DisplayRows(Me.pValues)
			mIsDisplayFoundValuesLocked = False
		End If
	End Sub

	Private Sub DisplayFoundNodes()
		Static mIsDisplayFoundNodesLocked As Boolean
		If Not mIsDisplayFoundNodesLocked Then
			mIsDisplayFoundNodesLocked = True
			pViewFoundNodes.DisplayRows(Me.pValues)
			mIsDisplayFoundNodesLocked = False
		End If
	End Sub

	''' <summary>
	''' Indexes 0 to 2 map to the three value helps by position; any other index is ignored.
	''' </summary>
	Private Sub DisplayAttrContext(ByVal pValue As com.sap.bi.et.selector.api.ISelContext, ByVal pIndex As Integer)
		Select Case pIndex
			Case 0
				mValueHelp1.SelectorContext = pValue
			Case 1
				mValueHelp2.SelectorContext = pValue
			Case 2
				mValueHelp3.SelectorContext = pValue
		End Select
	End Sub

	''' <summary>
	''' The tree receives the child flag and parent id from the same HierarchyNodesLoaded event that
	''' supplied the nodes.
	''' </summary>
	Private Sub DisplayNodes()
		Static mIsDisplayNodesLocked As Boolean
		If Not mIsDisplayNodesLocked Then
			mIsDisplayNodesLocked = True
			pViewAllNodes.DisplayNodes(Me.pNodes, Me.pChildNodesLoaded, pParentNodeId)
			mIsDisplayNodesLocked = False
		End If
	End Sub

	Private Sub InitializeContextMenu()
		cxmMenu.MenuItems.Clear()
		Dim lMenuItem As New MenuItem(com.sap.bi.et.selector.api.SELTexts.ShowOnlyAuthorizedValues, AddressOf OnShowOnlyAuthorizedValues)
		lMenuItem.Checked = [Controller].OnlyAuthorizedValues
		cxmMenu.MenuItems.Add(lMenuItem)

	End Sub

	''' <summary>
	''' Returns False when the attribute is Nothing, which IsSearchAllowed passes on for an unknown
	''' attribute name. The permitted operators depend on the condition's presentation format. For
	''' example, ContainsPattern is rejected when that format's ContainsPattern flag is False.
	''' Operators without a case are always rejected.
	''' </summary>
	Private Function CheckOperatorAllowed(ByVal iAttr As com.sap.bi.et.selector.api.ISelAttribute, ByVal iSelcondition _
	 As com.sap.bi.et.selector.api.ISelSelectionCondition) As Boolean

		Dim lIsAllowed As Boolean = False

		If iAttr Is Nothing Then
			Return False
		End If

		Dim lAllowedOperators As com.sap.bi.et.selector.api.SelAllowedOperators
		lAllowedOperators = iAttr.GetAllowedOperators(iSelcondition.PresentationFormat)

		Select Case iSelcondition.Operator
			Case com.sap.bi.et.selector.api.SELTOperatorType.Between
				lIsAllowed = lAllowedOperators.Between
			Case com.sap.bi.et.selector.api.SELTOperatorType.ContainsPattern
				lIsAllowed = lAllowedOperators.ContainsPattern
			Case com.sap.bi.et.selector.api.SELTOperatorType.GreaterEqual
				lIsAllowed = lAllowedOperators.GreaterEqual
			Case com.sap.bi.et.selector.api.SELTOperatorType.GreaterThan
				lIsAllowed = lAllowedOperators.GreaterThan
			Case com.sap.bi.et.selector.api.SELTOperatorType.Equal
				lIsAllowed = lAllowedOperators.Equal
			Case com.sap.bi.et.selector.api.SELTOperatorType.LessEqual
				lIsAllowed = lAllowedOperators.LessEqual
			Case com.sap.bi.et.selector.api.SELTOperatorType.LessThan
				lIsAllowed = lAllowedOperators.LessThan
			Case com.sap.bi.et.selector.api.SELTOperatorType.NotBetween
				lIsAllowed = lAllowedOperators.NotBetween
			Case com.sap.bi.et.selector.api.SELTOperatorType.NotEqual
				lIsAllowed = lAllowedOperators.NotEqual
			Case Else
				lIsAllowed = False
		End Select

		Return lIsAllowed

	End Function

	''' <summary>
	''' A condition on the characteristic itself is checked against the selection object; any other
	''' condition looks its attribute up by name. The loop stops at the first rejected condition and
	''' reports it with the display text, or the raw name if the lookup gave Nothing, plus the
	''' operator's enum name and the screen format. With no conditions the result is True.
	''' </summary>
	Private Function IsSearchAllowed() As Boolean

		Dim lAttribute As com.sap.bi.et.selector.api.ISelAttribute

		For Each lSelCondition As com.sap.bi.et.selector.api.ISelSelectionCondition In [Controller].CurrentSearchConditions
			If lSelCondition.ObjName = [Controller].Context.SelectionObject.TechName Then
				lAttribute = [Controller].Context.SelectionObject
			Else
				lAttribute = [Controller].Context.SelectionObject.Attributes(lSelCondition.ObjName)
			End If
			If Not CheckOperatorAllowed(lAttribute, lSelCondition) Then
				com.sap.bi.et.selector.api.SELErrorHandler.ShowError(com.sap.bi.et.selector.api.SELTexts.SearchConditionNotValid( _
				 New String() {If(lAttribute Is Nothing, lSelCondition.ObjName, CType(lAttribute, com.sap.bi.et.selector.api.ISelTexts).DisplayText), lSelCondition.ObjName, [System].Enum.GetName(GetType(com.sap.bi.et.selector.api.SELTOperatorString), lSelCondition.Operator), _
				  com.sap.bi.et.selector.api.SELConvert.ToScreenPresentationFormat(lSelCondition.PresentationFormat)}), "", "")
				Return False
			End If
		Next

		Return True

	End Function

	''' <summary>
	''' Replays the call queued while no handle existed, then clears it so that a later handle
	''' recreation does not display the same data again.
	''' </summary>
	Private Sub SelUICtrlToolSingleValues_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated

		If Not pDelegateInQueue Is Nothing Then
			Invoke(pDelegateInQueue)
			pDelegateInQueue = Nothing
		End If

	End Sub

End Class
