' Hosts a range-selection tool panel that creates a range view control for each custom-range view
' the controller lists and keeps the combo box, the front control and the controller's current
' view and operator in step. Initialization from the controller fills the view list, gives the
' range view its context, its operators and a validated copy of the first existing selection, and
' then shows the current view. Controller events push view and operator changes into the UI, while
' combo box and range view events push user changes back to the controller. GetCurrentSelection
' builds the result from whichever view control matches the current view.
#Region "Imports"

Imports com.sap.bi.et.selector.api
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
#End Region

Partial Friend Class SelUICtrlToolRanges

	Inherits SelUICtrlToolBase
	#Region "Objects"

#Region "Controls"
		''' <summary>
		''' Created in InitViews only when a custom-range view is listed; it stays Nothing
		''' otherwise, which InitViewControls checks.
		''' </summary>
		Private WithEvents pViewRanges As SelUICtrlRangeView
#End Region

#Region "Collections"
		''' <summary>
		''' Holds every view control added to the panel, so OnDisplayModeChanged can pass display
		''' mode changes on.
		''' </summary>
		Private pViewControls As Collection
#End Region

#End Region

#Region "Properties"

	Public Property Controller As SelUIToolRangesController
		Get
			' Narrows the base controller with CType, so a base controller of another type raises
			' InvalidCastException.
			Controller = CType(mController, SelUIToolRangesController)
		End Get
		Set
			MyBase.Controller = Value
		End Set
	End Property

#End Region

#Region "Methods"

	Public Overrides Sub UpdateData()
		If mController IsNot Nothing Then mController.UpdateData()
	End Sub

	''' <summary>
	''' Gives Nothing when the current view has no matching control; eErrorValues is not assigned
	''' here.
	''' </summary>
	Public Overrides Function GetCurrentSelection(ByRef eErrorValues As ISelFullSelectedValues) As SelUISelection
		Dim mSelection As SelUISelection

		If TypeOf GetCurrentViewControl() Is SelUICtrlTableView Then
			Dim mTableCtrl As SelUICtrlTableView
			mTableCtrl = CType(GetCurrentViewControl(), SelUICtrlTableView)

			Dim mRows As SelUITableRows
			mRows = mTableCtrl.SelectedRows

			mSelection = Controller.GetSelectionFromTableRows(mRows)
		ElseIf TypeOf GetCurrentViewControl() Is SelUICtrlRangeView Then
			Dim mRangeView As SelUICtrlRangeView

			mRangeView = CType(GetCurrentViewControl(), SelUICtrlRangeView)
			mSelection = Controller.GetSelectionFromIntervals(mRangeView.LowValueSelections, mRangeView.HighValueSelections)
		Else
			mSelection = Nothing
		End If

		Return mSelection
	End Function

	Private Sub mController_CurrentViewChanged()
		ShowCurrentView()
	End Sub

	Private Sub mController_CurrentOperatorChanged()
		ShowCurrentOperator()
	End Sub

	Private Sub OnOperatorChanged()
		'in case of wildcard change to input control and back to value list
		Dim mOldOperator As SelUIOperator
		' Captured before it is overwritten, so switching away from contains-pattern is caught
		' too.
		mOldOperator = Controller.CurrentOperator

		Controller.CurrentOperator = pViewRanges.CurrentOperator

		' The context is rebuilt only when the change goes to or from contains-pattern; for
		' example, equal to contains-pattern turns on external input and turns off variables.
		If Controller.Context.AllowContainsPattern AndAlso (Controller.CurrentOperator.OperatorType = SELTOperatorType.stoContainsPattern Or mOldOperator.OperatorType = SELTOperatorType.stoContainsPattern) Then
			Dim mContext As ISelContext
			mContext = Controller.GetContextForSelectorDialog
			mContext.ValueSource = Controller.Context.ValueSource

			If Controller.CurrentOperator.OperatorType = SELTOperatorType.stoContainsPattern Then
				mContext.AllowExternalInput = True
				mContext.SelectionObject.AllowVariables = False
			End If

			pViewRanges.SetContext(mContext)
			' Reapplies the display mode after the context swap, passing True where
			' OnDisplayModeChanged passes False.
			pViewRanges.ChangeDisplayMode(Controller.DisplayMode, True)
		End If
	End Sub

	Private Sub OnViewChanged()
		Controller.CurrentView = CType(cmbViews.SelectedItem, SelUIView)
	End Sub

	''' <summary>
	''' Views must be created before InitViewControls tests pViewRanges and before ShowCurrentView
	''' looks up the front control.
	''' </summary>
	Protected Overrides Sub InitFromController()
		InitTexts()
		InitViews()
		InitViewControls()
		ShowCurrentView()
	End Sub

	Protected Overrides Sub InitControllerEventHandlers()
		MyBase.InitControllerEventHandlers()
		AddHandler Controller.CurrentViewChanged, AddressOf mController_CurrentViewChanged
		AddHandler Controller.CurrentOperatorChanged, AddressOf mController_CurrentOperatorChanged
	End Sub

	Protected Overrides Sub OnDisplayModeChanged()
		' Only range views react; any other control in the list is skipped.
		For Each lControl As Control In pViewControls

			If TypeOf lControl Is SelUICtrlRangeView Then
				CType(lControl, SelUICtrlRangeView).ChangeDisplayMode(Controller.DisplayMode, False)
			End If
		Next
	End Sub

	Private Sub InitTexts()
		lblShowView.Text = SELTexts.Show
	End Sub

	Private Sub InitViews()
		cmbViews.Items.Clear()

		' Replaced on each call, so the list holds only the controls created in this pass.
		pViewControls = New Collection

		For Each lView As SelUIView In Controller.Views
			cmbViews.Items.Add(lView)

			Select Case lView.ViewType
				Case SelUIViewType.CustomRange
					pViewRanges = New SelUICtrlRangeView()
					AddViewCtrlToContainer(pViewRanges)
			End Select
		Next lView
	End Sub

	Private Sub InitViewControls()
		Dim mSelections As ISelFullSelectedValues

		If pViewRanges IsNot Nothing Then
			Dim mContext As ISelContext
			mContext = Controller.GetContextForSelectorDialog
			mContext.ValueSource = Controller.Context.ValueSource

			pViewRanges.SetContext(mContext)
			pViewRanges.SetOperators(Controller.Operators)

			mSelections = Controller.Context.Selections

			' Only the first existing selection is carried over, as a clone placed in a new
			' one-item list.
			If mSelections IsNot Nothing AndAlso mSelections.Count > 0 Then
				Dim mClonedSelection As ISelFullSelectedValue
				mClonedSelection = CType(mSelections.Item(0).Clone, ISelFullSelectedValue)

				Dim mFallbackSelections As ISelFullSelectedValues
				mFallbackSelections = New SelSelectedValues("dummy")

				mFallbackSelections.Add(mClonedSelection)

				' Validates with the context's value source when it reports support, or with the
				' default source when it reports none; with no source or any other answer, no
				' validation is done.
				If mContext.ValueSource IsNot Nothing AndAlso mContext.ValueSource.SupportsValidations = SELTSupport.stsTrue Then
					mContext.ValueSource.ValidateHierSelections(mContext.SelectionObject, Nothing, mFallbackSelections)
				ElseIf mContext.ValueSource IsNot Nothing AndAlso mContext.ValueSource.SupportsValidations = SELTSupport.stsFalse Then
					SelUIUtil.DefaultValueSource.ValidateHierSelections(mContext.SelectionObject, Nothing, mFallbackSelections)
				End If

				pViewRanges.SetSelections(mFallbackSelections)
			End If
		End If
	End Sub

	Private Sub AddViewCtrlToContainer(ByVal lControl As Control)
		pnlViewContainer.Controls.Add(lControl)

		lControl.Dock = DockStyle.Fill
		pViewControls.Add(lControl)
	End Sub

	Private Sub ShowCurrentView()
		cmbViews.SelectedItem = Controller.CurrentView

		ShowCurrentViewControl()
	End Sub

	Private Sub ShowCurrentViewControl()
		Dim mControl As Control
		mControl = GetCurrentViewControl()

		mControl.BringToFront()
	End Sub

	''' <summary>
	''' Maps the current view type to its control; only CustomRange has one, every other type gives
	''' Nothing.
	''' </summary>
	Private Function GetCurrentViewControl() As Control
		Dim mControl As Control

		Select Case Controller.CurrentView.ViewType
			Case SelUIViewType.CustomRange
				mControl = pViewRanges
			Case Else
				mControl = Nothing
		End Select

		Return mControl
	End Function

	Private Sub ShowCurrentOperator()
		pViewRanges.CurrentOperator = Controller.CurrentOperator

		ShowCurrentViewControl()
	End Sub

	Private Sub cmbViews_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbViews.SelectedIndexChanged

		OnViewChanged()
	End Sub

	Private Sub pViewRanges_OperatorChanged() Handles pViewRanges.OperatorChanged

		OnOperatorChanged()
	End Sub

#End Region

#Region "Construcion"

    ''' <summary>
    ''' InitializeComponent builds the label, combo box and panel that the init methods fill.
    ''' </summary>
    Public Sub New()
		MyBase.New
		InitializeComponent
    End Sub

#End Region

End Class
