' Runs the value-selection dialog. A left pane hosts one control per tool the controller offers.
' In expanded mode a right pane shows the selection being built, with toolbar and context-menu
' commands to move, include or exclude, copy and paste, download and upload, and save it. The form
' keeps only layout and UI state; every change to the selection goes to mController, whose
' SelectionChanged and CurrentToolChanged events come back here to redraw the view and refresh
' button states. InitFromController needs Controller to be set and runs from Load, from the first
' WM_SHOWWINDOW, or when Controller is assigned after loading. OK stores the controller's
' selection in ReturnSelection and records history, Cancel leaves it Nothing, and both close the
' form.
Option Explicit On
Option Strict On

Imports Syncfusion.Windows.Forms.Tools.XPMenus
Imports com.sap.bi.et.common
Imports com.sap.bi.et.selector.api

Partial Friend Class SelUIDialogForm

#Region "Fields"

    ''' <summary>
    ''' Windows message id for showing or hiding a window; WndProc uses the first one as a second
    ''' trigger for InitFromController.
    ''' </summary>
    Private Const WM_SHOWWINDOW As Integer = 24

    ''' <summary>
    ''' Set once InitFromController has run from Load or WndProc. After that, WndProc skips its own
    ''' initialization and a new Controller assignment re-initializes at once.
    ''' </summary>
    Private mLoaded As Boolean = False

    ''' <summary>
    ''' WithEvents fields: assigning a new instance, as AddTools does for each tool, moves the
    ''' Handles-bound handlers below to that instance, so events always come from the object the
    ''' field currently holds.
    ''' </summary>
    Private WithEvents mController As SelUIDialogController
    Private WithEvents mToolSingleValues As SelUICtrlToolSingleValues
    Private WithEvents mToolRanges As SelUICtrlToolRanges
    Private WithEvents mToolFavorites As SelUICtrlToolPersonalSelection
    Private WithEvents mToolHistory As SelUICtrlToolPersonalSelection
    Private WithEvents mToolVariables As SelUICtrlToolVariables
    Private WithEvents mFormSettings As SelUIFormSettingsDialog

    ''' <summary>
    ''' Every tool control built by AddTools, in the controller's order; ChangeDisplayMode walks it
    ''' to push mode and text type, so it must be filled before InitDisplayMode runs.
    ''' </summary>
    Private mToolControls As Collection
    ''' <summary>
    ''' True only between MouseDown and MouseUp on the splitter, so MouseMove resizes the panes only
    ''' while the button is held.
    ''' </summary>
    Private mSplitterMove As Boolean
    ''' <summary>
    ''' Expanded shows the selection pane on the right; collapsed shows only the tool pane, and OK
    ''' then takes the tool's current values as the whole selection.
    ''' </summary>
    Private mExpanded As Boolean = False
    ''' <summary>
    ''' Left share of the top panels' combined width, recomputed from the current widths on each
    ''' user resize before it is used; e.g. widths 300 and 100 give 0.75.
    ''' </summary>
    Private mLastLeftRightRatio As Double
    Private mShowToolParamArea As Boolean = True
    ''' <summary>
    ''' Raised around DoInitialLayout's own width changes so the Resize handler does not treat them
    ''' as a user resize and re-split the panes.
    ''' </summary>
    Private mProgrammaticResize As Boolean = False

    ''' <summary>
    ''' Result handed back to the caller: set only by OK, and Nothing after Cancel or after a new
    ''' initial selection is loaded.
    ''' </summary>
    Private mReturnSelection As SelUISelection
    ''' <summary>
    ''' Created on first save and reused for later saves in the same dialog.
    ''' </summary>
    Private mSaveSelDialog As SelUIFormSaveSelection

    ''' <summary>
    ''' A MenuItem whose caption is a single dash is drawn by WinForms as a separator line.
    ''' </summary>
    Private Const CONTEXT_MENU_SEPARATOR As String = "-"

#End Region   ' "Fields"

#Region "Members"

    ' Inform dialog (form) about the controller holding the data
    Public Property Controller() As SelUIDialogController
        Get
            Return mController
        End Get
        Set(ByVal value As SelUIDialogController)
            ' Once the form has loaded, a new controller re-runs the whole initialization,
            ' rebuilding tools, layout and context menu; before that, Load or WndProc does it.
            mController = value
            If mLoaded Then Me.InitFromController()
        End Set
    End Property

    ' Inform dialog (form) about the received selection (for the case of multiple selections)
    Public Sub InitialDataDisplay(ByVal iSelection As SelUISelection)
        'COR-8917
        mReturnSelection = Nothing

        ' Requires Controller to be set. Null or empty input clears the controller's selection;
        ' otherwise the items are added to what is already selected, without the replace flag.
        If iSelection Is Nothing OrElse iSelection.Count < 1 Then
            mController.ClearSelection()
            Return
        Else
            mController.AddToSelection(iSelection)
        End If

    End Sub

    ' Gets the selection when dialog closes (cancel - null, OK - modified selection
    Public ReadOnly Property ReturnSelection() As SelUISelection
        Get
            Return mReturnSelection
        End Get
    End Property

#End Region  ' "Members"


#Region "Event handlers"

    Private Sub mController_CurrentToolChanged() Handles mController.CurrentToolChanged
        ShowCurrentTool()
    End Sub

    ''' <summary>
    ''' The view is redrawn first so that the state refresh reads its selected items after it shows
    ''' the new selection.
    ''' </summary>
    Private Sub mController_SelectionChanged() Handles mController.SelectionChanged
        ShowCurrentSelection()
        OnSelectedSelectionItemsChanged()
    End Sub

    ''' <summary>
    ''' A newly saved favorite leaves the favorites tool's cached list stale, so the tool is
    ''' reloaded.
    ''' </summary>
    Private Sub mController_FavoritesAdded() Handles mController.FavoritesAdded
        OnFavoritesInvalidated()
    End Sub

    Private Sub mToolSingleValues_SelectionItemDoubleClicked() Handles mToolSingleValues.SelectionItemDoubleClicked
        OnSelectionItemDoubleClickedInTool()
    End Sub

    ''' <summary>
    ''' While the search box wants Enter, Enter presses the tool's search button; otherwise Enter
    ''' goes back to OK.
    ''' </summary>
    Private Sub mToolSingleValues_SearchOnSubmit(ByVal iToSearch As Boolean) Handles mToolSingleValues.SearchOnSubmit
        If iToSearch Then
            Me.AcceptButton = Me.mToolSingleValues.btnStartSearch
        Else
            Me.AcceptButton = Me.btnOK
        End If
    End Sub

    ''' <summary>
    ''' Enter adds to the selection only when the dialog is expanded and the tool asks for it. In
    ''' collapsed mode there is no selection pane, so Enter falls back to OK. ProcessDialogKey
    ''' relies on btnAddToSel being the accept button in the add case.
    ''' </summary>
    Private Sub mToolSingleValues_AddOnSubmit(ByVal iAddTo As Boolean) Handles mToolSingleValues.AddOnSubmit

        AcceptButton = Nothing

        If mExpanded Then
            If iAddTo Then
                AcceptButton = btnAddToSel
                Return
            End If
        End If

        AcceptButton = btnOK

    End Sub

    Private Sub mToolVariables_SelectionItemDoubleClicked() Handles mToolVariables.SelectionItemDoubleClicked
        OnSelectionItemDoubleClickedInTool()
    End Sub

    Private Sub mToolFavorites_SelectionItemDoubleClicked() Handles mToolFavorites.SelectionItemDoubleClicked
        OnSelectionItemDoubleClickedInTool()
    End Sub

    Private Sub mToolHistory_SelectionItemDoubleClicked() Handles mToolHistory.SelectionItemDoubleClicked
        OnSelectionItemDoubleClickedInTool()
    End Sub

    Private Sub mToolFavorites_HistoryInvalidated() Handles mToolFavorites.HistoryInvalidated
        OnHistoryInvalidated()
    End Sub

    Private Sub mToolFavorites_FavoritesInvalidated() Handles mToolFavorites.FavoritesInvalidated
        OnFavoritesInvalidated()
    End Sub

    Private Sub mToolSingleValues_DateItemDoubleClicked() Handles mToolSingleValues.DateItemDoubleClicked
        OnSelectionItemDoubleClickedInTool()
    End Sub

    Private Sub mToolHistory_ChangeToNextTool(ByVal pToolType As SelUIToolType) Handles mToolHistory.ChangeToNextTool
        OnChangeToNextTool(pToolType)
    End Sub

    'Creates a delegate
    Private Delegate Sub delLongFetchInitiatedCallback()

    ''' <summary>
    ''' Raised from a worker thread while the single-values tool loads slow data. InvokeRequired on
    ''' btnOK tells whether this runs off the UI thread; if so, the same handler is re-invoked
    ''' through Invoke, which blocks the worker until the UI thread has disabled OK and shown the
    ''' busy cursor, so OK cannot close the dialog mid-fetch.
    ''' </summary>
    Private Sub mToolSingleValues_LongFetchInitiated() Handles mToolSingleValues.LongFetchInitiated

        'If the calling thread had different thread than creating thread then create an object of delegate and then invoke 
        If Me.btnOK.InvokeRequired Then
            Dim lCallback As New delLongFetchInitiatedCallback(AddressOf Me.mToolSingleValues_LongFetchInitiated)
            Me.Invoke(lCallback, New Object() {})
        Else
            Me.btnOK.Enabled = False
            Cursor = SelUIUtil.DisplayBusy()
        End If

    End Sub

    Private Delegate Sub delLongFetchCompletedCallback()

    ''' <summary>
    ''' Counterpart of LongFetchInitiated: it marshals to the UI thread the same way, then
    ''' re-enables OK and restores the default cursor.
    ''' </summary>
    Private Sub mToolSingleValues_LongFetchCompleted() Handles mToolSingleValues.LongFetchCompleted
        If Me.btnOK.InvokeRequired Then
            Dim lCallback As New delLongFetchCompletedCallback(AddressOf Me.mToolSingleValues_LongFetchCompleted)
            Me.Invoke(lCallback, New Object() {})
        Else
            Me.btnOK.Enabled = True
            Cursor = SelUIUtil.DisplayDefault()
        End If
    End Sub

#End Region ' "Event handlers"

#Region "Methods"

    ''' <summary>
    ''' Runs initialization without checking mLoaded; setting the flag afterwards makes WndProc skip
    ''' its own run and lets later Controller assignments re-initialize directly.
    ''' </summary>
    Private Sub SelUIDialogForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.InitFromController()
        mLoaded = True

    End Sub

    'InitFromController was part of Load event of Form (execute the code only at the first time of Form activation)
    Private Sub SelUIDialogForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Static lFirstActivation As Boolean = True

        If lFirstActivation Then


            lFirstActivation = False
        End If

    End Sub

    ''' <summary>
    ''' Only user-driven resizes re-split the panes; DoInitialLayout sets mProgrammaticResize while
    ''' it changes Me.Width itself.
    ''' </summary>
    Private Sub SelUIDialogForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Not mProgrammaticResize Then
            OnUserFormResize()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, whether it comes from OK, Cancel or the window's close box.
    ''' </summary>
    Private Sub SelUIDialogForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        SelUIThreadController.DisposeAll()
        SelUIUtil.InitAll()
    End Sub

    ''' <summary>
    ''' Pushes the chosen tool to the controller. Focus is then returned to the combo, because
    ''' showing a tool, if the controller reports the change, focuses the tool control.
    ''' </summary>
    Private Sub cmbTools_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTools.SelectedIndexChanged
        OnToolChanged()
        cmbTools.Focus()
    End Sub

    Private Sub splSplitter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseDown
        mSplitterMove = True
        splSplitter.BorderStyle = BorderStyle.Fixed3D
    End Sub

    Private Sub splSplitter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseUp
        mSplitterMove = False
        splSplitter.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' e.X is measured from the splitter's own left edge, so it is the drag distance added to the
    ''' left pane; e.g. left pane 300 and e.X 12 give 312. Zero is skipped because it would change
    ''' nothing.
    ''' </summary>
    Private Sub splSplitter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseMove
        If mSplitterMove Then
            If e.X <> 0 Then
                OnSplitterMove(e.X)
            End If
        End If
    End Sub

    Private Sub btnToggleMoreLess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToggleMoreLess.Click
        OnToggleMoreLess()
    End Sub

    ''' <summary>
    ''' The button and picture versions of add and remove run the same code.
    ''' </summary>
    Private Sub btnAddToSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToSel.Click
        OnAddToSelection()
    End Sub

    Private Sub picAddToSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAddToSel.Click
        OnAddToSelection()
    End Sub

    Private Sub picDelFromSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDelFromSel.Click
        OnRemoveFromSelection()
    End Sub

    Private Sub btnDelFromSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelFromSel.Click
        OnRemoveFromSelection()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnDialogOK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnDialogCancel()
    End Sub

    ''' <summary>
    ''' Each display button changes only the mode and keeps the controller's current text type.
    ''' </summary>
    Private Sub tbiDisplayDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDisplayDefault.Click
        ChangeDisplayMode(SelUIDisplayMode.Default, mController.DisplayTextType)
    End Sub

    Private Sub tbiDisplayText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDisplayText.Click
        ChangeDisplayMode(SelUIDisplayMode.Text, mController.DisplayTextType)
    End Sub

    Private Sub tbiDisplayKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDisplayKey.Click
        ChangeDisplayMode(SelUIDisplayMode.Key, mController.DisplayTextType)
    End Sub

    Private Sub tbiDisplayTextKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDisplayTextKey.Click
        ChangeDisplayMode(SelUIDisplayMode.TextKey, mController.DisplayTextType)
    End Sub

    Private Sub tbiDisplayKeyText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDisplayKeyText.Click
        ChangeDisplayMode(SelUIDisplayMode.KeyText, mController.DisplayTextType)
    End Sub

    Private Sub tbiSelSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelSave.Click
        OnSelectionSave()
    End Sub

    Private Sub tbiDownLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiDownLoad.Click
        OnSelectionDownload()
    End Sub

    Private Sub tbiUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiUpload.Click
        OnSelectionUpload()
    End Sub

    Private Sub tbiSelOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelOffset.Click
        OnVariableOffset()
    End Sub

    Private Sub tbiSelMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveUp.Click
        OnSelectionItemMove(SelUIItemMove.Up)
    End Sub

    Private Sub tbiSelMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveDown.Click
        OnSelectionItemMove(SelUIItemMove.Down)
    End Sub

    Private Sub tbiSelMoveTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveTop.Click
        OnSelectionItemMove(SelUIItemMove.Top)
    End Sub

    Private Sub tbiSelMoveBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveBottom.Click
        OnSelectionItemMove(SelUIItemMove.Bottom)
    End Sub

    Private Sub tbiSelInclude_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelInclude.Click
        OnIncludeExclude(False)
    End Sub

    Private Sub tbiSelExclude_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelExclude.Click
        OnIncludeExclude(True)
    End Sub

    ''' <summary>
    ''' ModifierKeys must equal Control exactly, so Ctrl+Shift+C or Ctrl+Alt+V are ignored.
    ''' </summary>
    Private Sub mSelectionView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mSelectionView.KeyDown
        'Ctrl+C =Copy, Ctrl+V = Paste, Ctrl+X = Cut
        If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
            If e.KeyCode = Keys.C Then
                OnSelectionCopy()
            ElseIf e.KeyCode = Keys.V Then
                OnSelectionPaste()
            ElseIf e.KeyCode = Keys.X Then
                OnSelectionCut()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Context-menu handlers are wired by InitializeContextMenu through EventHandler delegates
    ''' rather than Handles clauses.
    ''' </summary>
    Private Sub menuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OnSelectionCopy()
    End Sub

    Private Sub menuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OnSelectionPaste()
    End Sub

    Private Sub menuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OnSelectionCut()
    End Sub

    ''' <summary>
    ''' Recomputes enablement just before the menu opens; this also re-reads the clipboard, so Paste
    ''' reflects its current contents.
    ''' </summary>
    Private Sub cxmMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cxmMenu.Popup
        OnSelectedSelectionItemsChanged()
    End Sub

    Private Sub mSelectionView_SelectedItemsChanged() Handles mSelectionView.SelectedItemsChanged
        OnSelectedSelectionItemsChanged()
    End Sub

    Private Sub tbiSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSettings.Click
        OnInvokeSettings()
    End Sub

    ''' <summary>
    ''' The toolbar button steps through the modes in the order GetNextDisplayMode defines.
    ''' </summary>
    Private Sub tbiDisplay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbiDisplay.Click
        ChangeDisplayMode(GetNextDisplayMode(mController.DisplayMode), mController.DisplayTextType)
    End Sub

    ''' <summary>
    ''' Dragging items onto the selection view adds the current tool's values. Dragging selection
    ''' items onto any tool removes them from the selection, as does double-clicking them in the
    ''' view.
    ''' </summary>
    Private Sub mSelectionView_ItemsDragDropped() Handles mSelectionView.ItemsDragDropped
        OnAddToSelection()
    End Sub

    ''' <summary>
    ''' A drag inside the view reorders items; the view reports the direction and how many positions
    ''' to move.
    ''' </summary>
    Private Sub mSelectionView_ItemsRearranged(ByVal iMove As SelUIItemMove, ByVal iNoOfPositions As Integer) Handles mSelectionView.ItemsRearranged
        OnSelectionItemMove(iMove, iNoOfPositions)
    End Sub

    Private Sub mToolFavorites_ItemsDragDropped() Handles mToolFavorites.ItemsDragDropped
        OnRemoveFromSelection()
    End Sub

    Private Sub mToolHistory_ItemsDragDropped() Handles mToolHistory.ItemsDragDropped
        OnRemoveFromSelection()
    End Sub

    Private Sub mToolRanges_ItemsDragDropped() Handles mToolRanges.ItemsDragDropped
        OnRemoveFromSelection()
    End Sub

    Private Sub mToolSingleValues_ItemsDragDropped() Handles mToolSingleValues.ItemsDragDropped
        OnRemoveFromSelection()
    End Sub

    Private Sub mToolVariables_ItemsDragDropped() Handles mToolVariables.ItemsDragDropped
        OnRemoveFromSelection()
    End Sub

    Private Sub mSelectionView_SelectedItemsDoubleClicked() Handles mSelectionView.SelectedItemsDoubleClicked
        OnRemoveFromSelection()
    End Sub

    ''' <summary>
    ''' Help opens only while a backend connection exists; Process.Start receives the help target
    ''' from SELHelp.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        If com.sap.bi.et.Communication.CommunicationFactory.Connected Then
            System.Diagnostics.Process.Start(SELHelp.GetHelpForSelectorForm())
        End If
    End Sub

    ''' <summary>
    ''' Tooltips are set on each hover from the localized text properties.
    ''' </summary>
    Private Sub btnAddToSel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToSel.MouseEnter
        ttDialog.SetToolTip(btnAddToSel, SELTexts.MoveToSelection)
    End Sub

    Private Sub btnDelFromSel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelFromSel.MouseEnter
        ttDialog.SetToolTip(btnDelFromSel, SELTexts.RemoveFromSelection)
    End Sub

    Private Sub picAddToSel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAddToSel.MouseEnter
        ttDialog.SetToolTip(picAddToSel, SELTexts.MoveToSelection)
    End Sub

    Private Sub picDelFromSel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDelFromSel.MouseEnter
        ttDialog.SetToolTip(picDelFromSel, SELTexts.RemoveFromSelection)
    End Sub


#End Region '"Event handlers


#Region "Functions"

    ''' <summary>
    ''' SelectedItem is a SelUITool placed in the combo by AddTools; the CType would throw if
    ''' anything else were in the list.
    ''' </summary>
    Private Sub OnToolChanged()
        mController.CurrentTool = CType(cmbTools.SelectedItem, SelUITool)
    End Sub

    ''' <summary>
    ''' Keeps the left/right split across user resizes. When collapsed, the right pane is 0 wide, so
    ''' the ratio is 1 and the left pane takes all of the form minus padding; e.g. form 600 and
    ''' padding, say, 20 give 580. When expanded, the panes split evenly, e.g. form 820 gives left
    ''' 400. CShort rounds the value and throws above 32767.
    ''' </summary>
    Private Sub OnUserFormResize()
        Dim lLeftWidth As Integer = pnlAreaTopLeft.Width
        Dim lRightWidth As Integer = pnlAreaTopRight.Width
        Dim lTotalWidth As Integer = lLeftWidth + lRightWidth
        mLastLeftRightRatio = CDbl(lLeftWidth) / CDbl(lTotalWidth)

        If mExpanded Then
            HRealignFromNewLeftWidth(CShort((CDbl(Me.Width - SelUILayout.FormRightBorderPadding) / 2.0)))
        Else
            HRealignFromNewLeftWidth(CShort(CDbl(Me.Width - SelUILayout.FormRightBorderPadding) * mLastLeftRightRatio))
        End If
    End Sub

    Private Sub OnSplitterMove(ByVal pMove As Integer)
        HRealignFromNewLeftWidth(pnlAreaTopLeft.Width + pMove)
    End Sub

    ''' <summary>
    ''' Flips between collapsed and expanded and redoes the full width layout; AcceptButton is left
    ''' unchanged here.
    ''' </summary>
    Private Sub OnToggleMoreLess()
        mExpanded = Not mExpanded
        DoInitialLayout()
    End Sub

    ''' <summary>
    ''' Asks the current tool for its selection and passes a fresh value collection that the tool
    ''' may fill. A null result adds nothing. Without multi-selection, the tool's values always
    ''' replace the selection. Returns True only when the tool left the collection empty; OnDialogOK
    ''' keeps the dialog open otherwise.
    ''' </summary>
    Private Function OnAddToSelection(Optional ByVal pReplaceExisting As Boolean = False) As Boolean
        Dim lValuesAdded As Boolean
        Dim lSelection As SelUISelection
        Dim lSelectedValues As ISelFullSelectedValues

        lSelectedValues = New SelSelectedValues("dummy")
        lSelection = GetCurrentToolControl().GetCurrentSelection(lSelectedValues)
        If Not lSelection Is Nothing Then
            ' Checks if more than one values are allowed and if not, replace current selection
            If Not mController.AllowMultiSelection Then
                pReplaceExisting = True
            End If
            mController.AddToSelection(lSelection, pReplaceExisting)
        End If
        If lSelectedValues.Count > 0 Then
            lValuesAdded = False
        Else
            lValuesAdded = True
        End If
        Return lValuesAdded
    End Function

    ''' <summary>
    ''' Removes the view's selected items through the controller, whose selection change then drives
    ''' the redraw.
    ''' </summary>
    Private Sub OnRemoveFromSelection()
        mController.RemoveFromSelection(mSelectionView.SelectedItems)
    End Sub

    ''' <summary>
    ''' In collapsed mode, the tool's current values replace the whole selection before closing, and
    ''' a False result keeps the dialog open. Otherwise history is recorded and the shared data
    ''' cache is cleared. The controller's selection is stored in ReturnSelection before Close, so
    ''' the caller can read it once the dialog is gone.
    ''' </summary>
    Private Sub OnDialogOK()
        Dim lValueAdded As Boolean = True
        If Not mExpanded Then
            lValueAdded = OnAddToSelection(True)
        End If
        If lValueAdded Then
            UpdateHistory()
            Me.ClearAllCache()
            mReturnSelection = mController.Selection
            Me.Close()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ClearAllCache()
        SELDataCache.ClearCache()
    End Sub

    ''' <summary>
    ''' Double-clicking a value in any tool adds it when expanded; when collapsed, it confirms the
    ''' dialog with that value.
    ''' </summary>
    Private Sub OnSelectionItemDoubleClickedInTool()
        If mExpanded Then
            OnAddToSelection()
        Else
            OnDialogOK()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the history tool from scratch: its used value sets and its cache, plus the shared
    ''' data cache, are cleared before UpdateData reloads it. Nothing happens if the controller
    ''' offered no history tool.
    ''' </summary>
    Private Sub OnHistoryInvalidated()
        If Not mToolHistory Is Nothing Then
            mToolHistory.Controller.UsedValueSets.Clear()
            mToolHistory.Controller.ClearCache()
            SELDataCache.ClearCache()
            mToolHistory.Controller.UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' After a settings change, the single-values tool drops its cache, refreshes its attributes
    ''' and then reloads, so the reload uses the new attributes.
    ''' </summary>
    Private Sub OnAttributesChanged()
        If Not mToolSingleValues Is Nothing Then
            mToolSingleValues.Controller.ClearCache()
            mToolSingleValues.UpdateAttributes()
            mToolSingleValues.Controller.UpdateData()
        End If
    End Sub

    Private Sub OnFavoritesInvalidated()
        If Not mToolFavorites Is Nothing Then
            mToolFavorites.Controller.ClearCache()
            mToolFavorites.Controller.UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Every tool type passed here leads to the SingleValues tool; setting CurrentTool lets the
    ''' controller switch the visible tool.
    ''' </summary>
    Private Sub OnChangeToNextTool(ByVal pToolType As SelUIToolType)
        Select Case pToolType
            Case SelUIToolType.Favorites
                Controller.CurrentTool = Controller.Tools(SelUIToolType.SingleValues)
            Case SelUIToolType.History
                Controller.CurrentTool = Controller.Tools(SelUIToolType.SingleValues)
            Case Else
                Controller.CurrentTool = Controller.Tools(SelUIToolType.SingleValues)
        End Select
    End Sub

    ''' <summary>
    ''' ReturnSelection is cleared so that a cancelled dialog hands Nothing back to the caller.
    ''' </summary>
    Private Sub OnDialogCancel()
        Me.Close()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        mReturnSelection = Nothing
    End Sub

    ''' <summary>
    ''' The settings dialog is reused across openings but receives the current context each time.
    ''' Only on OK are the display mode and text type re-read from the selection object and the
    ''' single-values attributes reloaded.
    ''' </summary>
    Private Sub OnInvokeSettings()
        If mFormSettings Is Nothing Then
            mFormSettings = New SelUIFormSettingsDialog()
        End If
        mFormSettings.SelectorContext = Controller.Context

        If mFormSettings.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ChangeDisplayMode(SelUIUtil.ToUIDisplayMode(Controller.Context.SelectionObject.UserSetPresentationType), Controller.Context.SelectionObject.TextType)
            OnAttributesChanged()
        End If
    End Sub

    ''' <summary>
    ''' Gives the existing favorites to the save dialog and saves the whole current selection only
    ''' when a result carrying a value comes back.
    ''' </summary>
    Private Sub OnSelectionSave()
        If mSaveSelDialog Is Nothing Then
            mSaveSelDialog = New SelUIFormSaveSelection
        End If
        Dim lSaveSelResult As SelUISaveSelectionResult
        Dim lFavorites As SelUIKeyTextValueList
        lFavorites = mController.GetFavoritesList()
        lSaveSelResult = mSaveSelDialog.Run(lFavorites)
        If Not lSaveSelResult Is Nothing AndAlso Not lSaveSelResult.Value Is Nothing Then
            mController.SaveSelectionAsFavorite(mController.Selection, lSaveSelResult)
        End If
    End Sub

    ''' <summary>
    ''' Download, copy and cut accept only fixed values and fixed value ranges; any other item type
    ''' shows a single error and rejects the whole set. Null or empty input returns False without a
    ''' message, so an empty selection makes Download do nothing.
    ''' </summary>
    Private Function HandleDownloadableSelections(ByVal iSelection As SelUISelection) As Boolean
        Dim lValidForDownload As Boolean

        If Not iSelection Is Nothing AndAlso iSelection.Count >= 1 Then
            Dim lDownloadNotAllowed As String = String.Empty

            For Each Item As SelUISelectionItem In iSelection
                Select Case Item.SelectionType
                    Case SelUISelectionType.FixValue, SelUISelectionType.FixValueRange
                    Case Else
                        lDownloadNotAllowed = SELTexts.DownloadNotAllowed
                End Select
            Next Item

            If lDownloadNotAllowed <> String.Empty Then
                SELErrorHandler.ShowError(lDownloadNotAllowed)
                lValidForDownload = False
            Else
                lValidForDownload = True
            End If
        End If

        Return lValidForDownload

    End Function

    ''' <summary>
    ''' Copies the selected items as keys, one per CRLF line; the second argument True keeps the
    ''' data on the clipboard after the application exits. Returns False when the item types are
    ''' rejected or the clipboard throws, which stops Cut from removing anything. Returns True when
    ''' nothing is selected.
    ''' </summary>
    Private Function OnSelectionCopy() As Boolean
        If (Not mSelectionView.SelectedItems Is Nothing) AndAlso mSelectionView.SelectedItems.Count > 0 Then

            If Not HandleDownloadableSelections(mSelectionView.SelectedItems) Then
                Return False
            End If

            Dim lValuesToCopy As ISelFullSelectedValues = SelUIUtil.ConvertSelections(mSelectionView.SelectedItems)
            Dim lText As String
            Dim lAddInfo As String = Nothing

            lText = SelUIUtil.GetDisplayText(lAddInfo, lValuesToCopy, SelUIDisplayMode.Key, vbCrLf, False)
            Try
                Windows.Forms.Clipboard.SetDataObject(lText, True)
            Catch lEx As System.Exception
                Return (False)
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prefers Unicode text and falls back to plain text; with neither format present the result is
    ''' String.Empty.
    ''' </summary>
    Private Function GetClipboardData() As String
        Dim lData As IDataObject
        Dim lText As String = String.Empty

        lData = Clipboard.GetDataObject()
        If Not lData Is Nothing AndAlso lData.GetDataPresent(DataFormats.UnicodeText) Then
            lText = CStr(lData.GetData(DataFormats.UnicodeText))
        ElseIf Not lData Is Nothing AndAlso lData.GetDataPresent(DataFormats.Text) Then
            lText = CStr(lData.GetData(DataFormats.Text))
        End If

        Return lText
    End Function

    ''' <summary>
    ''' Pasted text is split on CR, LF and Tab, empty pieces are dropped, and the rest is joined
    ''' with ';' after a leading ';'. E.g. "A", CRLF, "B", Tab, "C" splits into A, empty, B, C and
    ''' becomes ";;A;B;C". Only the values that pass validation are added to the selection.
    ''' </summary>
    Private Sub OnSelectionPaste()
        Dim lText As String = String.Empty
        Dim lvalue As ISelFullSelectedValues
        Dim lSelection As SelUISelection
        Dim lParamMode As Boolean

        lText = GetClipboardData()

        ' confirm that there is something to paste then
        If lText <> String.Empty And lText.Trim.Length > 0 Then
            Dim separator As Char() = {ControlChars.Cr, ControlChars.Lf, ControlChars.Tab}
            Dim lDataSplit As String() = lText.Split(separator)
            Dim lStrToAdd As String = ";"

            For Each singleval As String In lDataSplit
                If Not singleval Is Nothing AndAlso singleval <> String.Empty Then
                    lStrToAdd = lStrToAdd & ";" & singleval
                End If
            Next

            lParamMode = False
            ' Paste always validates with parameter mode off, whatever the execution mode; upload
            ' derives the flag from the context instead.
            lvalue = SelUIUtil.ValidateValuesForFileUpLoad(lStrToAdd, Me.Controller.Context.SelectionObject, Me.Controller.Context.ValueSource, lParamMode, Me.Controller.Context.AllowContainsPattern)

            ' convert to SelUIselection and add to selection object

            If Not lvalue Is Nothing AndAlso lvalue.Count > 0 Then
                lSelection = SelUIUtil.ConvertSelections(lvalue, mController.Context.SelectionObject)
                mController.AddToSelection(lSelection)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes only after a successful copy, so a rejected item type or a clipboard error leaves
    ''' the selection intact.
    ''' </summary>
    Private Sub OnSelectionCut()
        If (OnSelectionCopy() = True) Then
            OnRemoveFromSelection()
        End If
    End Sub


    ''' <summary>
    ''' Writes the whole controller selection, not only the selected items, as keys separated by
    ''' CRLF. FilterIndex is 1-based, so the .txt filter is preselected. Only
    ''' UnauthorizedAccessException is caught and shown; the Finally closes the writer and the
    ''' stream even if writing throws.
    ''' </summary>
    Private Sub OnSelectionDownload()

        Dim lStream As IO.Stream
        Dim lStreamWriter As IO.StreamWriter
        Dim lSaveFileDialog As New SaveFileDialog
        Dim lValuesToDownload As ISelFullSelectedValues

        If HandleDownloadableSelections(mController.Selection) Then
            lValuesToDownload = SelUIUtil.ConvertSelections(mController.Selection)
            lSaveFileDialog.Filter = "txt files (*.txt)|*.txt|CSV files (*.CSV)|*.CSV"
            lSaveFileDialog.FilterIndex = 1
            lSaveFileDialog.RestoreDirectory = True
            lSaveFileDialog.OverwritePrompt = True
            Try
                If lSaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    lStream = lSaveFileDialog.OpenFile()
                    If Not lStream Is Nothing Then
                        lStreamWriter = New IO.StreamWriter(lStream)
                        Try
                            Dim lInfoObject As ISelInfoObject
                            lInfoObject = mController.Context.SelectionObject
                            ' With an info object, its compound and concatenated-value flags shape
                            ' the key text; without one, both are treated as off.
                            If Not lInfoObject Is Nothing Then
                                lStreamWriter.Write(SelUIUtil.GetDisplayText(Nothing, lValuesToDownload, SelUIDisplayMode.Key, vbCrLf, lInfoObject.IsCompoundCharacteristic, lInfoObject.UseConcatenatedValue))
                            Else
                                lStreamWriter.Write(SelUIUtil.GetDisplayText(Nothing, lValuesToDownload, SelUIDisplayMode.Key, vbCrLf, False))
                            End If
                        Finally
                            lStreamWriter.Close()
                            lStream.Close()
                        End Try
                    End If

                End If
            Catch ex As UnauthorizedAccessException
                SELErrorHandler.ShowError(ex.Message)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Reads the chosen file line by line, skipping blank and duplicate lines. It then validates
    ''' the text as one ';'-joined string and adds the valid values to the selection. Parameter mode
    ''' is on only when the context runs in the parameter editor.
    ''' </summary>
    Private Sub OnSelectionUpload()
        Dim lSaveSelResult As SelUISaveSelectionResult = Nothing
        Dim lOpenFileDialog As New OpenFileDialog
        Dim lValuesToUpLoad As String = Nothing
        Dim lReadLine As String
        Dim lStreamReader As IO.StreamReader
        Dim lStream As IO.Stream
        Dim lValue As ISelFullSelectedValues
        Dim lSelection As SelUISelection
        Dim lParamMode As Boolean
        Dim lPreserver As New System.Collections.Hashtable

        lOpenFileDialog.Filter = "txt files (*.txt)|*.txt|CSV files (*.CSV)|*.CSV"
        lOpenFileDialog.FilterIndex = 1
        lOpenFileDialog.RestoreDirectory = True

        If lOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            lStream = lOpenFileDialog.OpenFile()
            If Not lStream Is Nothing Then
                lStreamReader = New IO.StreamReader(lStream)

                Try
                    'Read each line and cancatenate
                    Do While True
                        lReadLine = lStreamReader.ReadLine
                        If lReadLine Is Nothing Then
                            Exit Do 'bail out of the loop.
                        End If
                        If lReadLine.Trim.Length <> 0 Then
                            ' Duplicates are detected with every '!' removed, but the first
                            ' occurrence is kept as written; e.g. lines "!A", "A", "A" keep only
                            ' "!A". The key is not trimmed, so "A " and "A" both pass, although
                            ' TrimEnd then stores both as "A".
                            If Not lPreserver.Contains(lReadLine.Replace("!", "")) Then
                                lPreserver.Add(lReadLine.Replace("!", ""), lReadLine.Replace("!", ""))
                                lValuesToUpLoad = lValuesToUpLoad & lReadLine.TrimEnd & ControlChars.CrLf
                            End If
                        End If
                    Loop
                Finally
                    lStreamReader.Close()
                    lStream.Close()
                End Try
            End If
        End If

        If Not lValuesToUpLoad Is Nothing AndAlso lValuesToUpLoad.Trim.Length > 0 Then
            ' E.g. lines A and B accumulate as "A" CRLF "B" CRLF, become "A;B;", then ";A;B;".
            lValuesToUpLoad = lValuesToUpLoad.Replace(ControlChars.CrLf, ";")
            lValuesToUpLoad = ";" & lValuesToUpLoad
            lParamMode = (Me.Controller.Context.ExecutionMode = SELTExecutionMode.ParameterEditor)
            lValue = SelUIUtil.ValidateValuesForFileUpLoad(lValuesToUpLoad, Me.Controller.Context.SelectionObject, Me.Controller.Context.ValueSource, lParamMode, Me.Controller.Context.AllowContainsPattern)

            ' convert to SelUIselection and add to selection object

            If Not lValue Is Nothing AndAlso lValue.Count > 0 Then
                lSelection = SelUIUtil.ConvertSelections(lValue, mController.Context.SelectionObject)
                mController.AddToSelection(lSelection)
            End If
        End If

        mController.SaveSelectionAsFavorite(mController.Selection, lSaveSelResult)

    End Sub

    ''' <summary>
    ''' A variable offset applies only when exactly one item is selected.
    ''' </summary>
    Private Sub OnVariableOffset()
        If Not mSelectionView.SelectedItems Is Nothing _
            AndAlso mSelectionView.SelectedItems.Count = 1 Then
            mController.SelectVariableOffset(mSelectionView.SelectedItems(0))
        End If
    End Sub

    ''' <summary>
    ''' A move needs exactly one selected item and a focusable view; iNoOfPositions is 1 for the
    ''' toolbar buttons and the drag distance for ItemsRearranged.
    ''' </summary>
    Private Sub OnSelectionItemMove(ByVal pMove As SelUIItemMove, Optional ByVal iNoOfPositions As Integer = 1)
        ' Only one value selected at a time
        If Not mSelectionView.SelectedItems Is Nothing _
            AndAlso mSelectionView.SelectedItems.Count = 1 _
            AndAlso mSelectionView.CanFocus Then
            mController.MoveSelectionItem(mSelectionView.SelectedItems(0), pMove, iNoOfPositions)
        End If
    End Sub

    ''' <summary>
    ''' Derives toolbar and context-menu enablement from the view's selected items, the controller
    ''' and the selection object; it runs after selection changes, on menu popup, after
    ''' include/exclude and during initialization. Menu indices assume InitializeContextMenu's
    ''' order: with AllowExclude, 0 include, 1 exclude, 3 save, 5 download, 6 upload, 8 offset, 10
    ''' to 12 cut, copy, paste; without it, 0 save, 2 download, 3 upload, 5 offset, 7 to 9 cut,
    ''' copy, paste.
    ''' </summary>
    Private Sub OnSelectedSelectionItemsChanged()
        Dim lSelectedItems As SelUISelection
        Dim lItem As ISelUISelectionItem
        Dim lSelMovePossible As Boolean
        Dim lExcludePossible As Boolean
        Dim lIncludePossible As Boolean
        Dim lVarOffsetPossible As Boolean
        Dim lMenuItemEnable As Boolean = False
        Dim lDownloadAllowed As Boolean
        Dim lPasteAllowed As Boolean
        Dim lCopyData As String
        Dim lDataPresent As Boolean

        lSelectedItems = mSelectionView.SelectedItems
        ' Removing needs at least one selected item; the four move buttons need exactly one.
        btnDelFromSel.Enabled = (Not lSelectedItems Is Nothing AndAlso lSelectedItems.Count > 0)
        lSelMovePossible = (Not lSelectedItems Is Nothing) AndAlso (lSelectedItems.Count = 1)
        tbiSelMoveUp.Enabled = lSelMovePossible
        tbiSelMoveDown.Enabled = lSelMovePossible
        tbiSelMoveTop.Enabled = lSelMovePossible
        tbiSelMoveBottom.Enabled = lSelMovePossible

        ' Enable / Disable Settings (ToolBar and menu)
        tbiSelOffset.Visible = Me.Controller.Context.SelectionObject.AllowVariables
        tbiSettings.Visible = Me.Controller.Context.SelectionObject.AllowSettings

        ' Enable/Disable Favorites save button and corresponding menu item
        Dim lEnableFav As Boolean = Me.Controller.Context.SelectionObject.AllowFavourites

        ' Disable save favorite if object is a compound and Useconcatenatedvalues is disabled
        If Me.Controller.Context.SelectionObject.IsCompoundCharacteristic AndAlso Not Me.Controller.Context.SelectionObject.UseConcatenatedValue Then
            lEnableFav = False
        End If

        tbiSelSave.Visible = lEnableFav

        ' Include and exclude start disabled, both on the toolbar and in the menu, and the loop
        ' below enables each only if some selected item qualifies; lMenuItemEnable records that
        ' the menu has items to index.
        lExcludePossible = False
        lIncludePossible = False
        lVarOffsetPossible = False

        ' set the menu items state
        If cxmMenu.MenuItems.Count > 0 Then
            If mController.AllowExclude Then
                cxmMenu.MenuItems(0).Enabled = False
                cxmMenu.MenuItems(1).Enabled = False
            End If
            lMenuItemEnable = True
        End If

        ' Download and save are allowed with any item selected, or with none selected when the
        ' whole selection is non-empty, since download writes the whole selection.
        If Not lSelectedItems Is Nothing AndAlso lSelectedItems.Count > 0 Then
            lDownloadAllowed = True
            ' Offset is possible only for a single item that is an offset-capable variable and is
            ' allowed by the current variables.
            If lSelectedItems.Count = 1 Then
                lItem = lSelectedItems(0)
                If SelUIUtil.IsVariableForOffset(lItem, Me.Controller.Context.SelectionObject) Then
                    lVarOffsetPossible = SelUIUtil.IsOffsetAllowedInGivenVars(lItem, Me.Controller.Context.SelectionObject, Me.Controller.UpdateVariablesIfNeeded)
                End If
            End If

            For Each lItem In lSelectedItems
                ' Check if the vairables for Exclude / Include is allowed or not for the selected item. If not allowed functionality should be disabled on
                'selecting it (e.g We can not allow expressions to get excluded against a Non Set Variable)
                '' COR-2441... LINKED TO 7.00 PATCH
                If IsOtherRange(lItem, Me.Controller.UpdateVariablesIfNeeded) = False Then
                    If mController.AllowExclude() Then
                        ' An excluded item enables Include (menu 0 and tbiSelInclude), an included
                        ' item enables Exclude (menu 1 and tbiSelExclude), and a mixed set enables
                        ' both. Items that IsOtherRange flags enable neither.
                        If lItem.IsExcluded Then
                            lExcludePossible = True
                            If lMenuItemEnable Then
                                cxmMenu.MenuItems(0).Enabled = True
                            End If
                        Else
                            lIncludePossible = True
                            If lMenuItemEnable Then
                                cxmMenu.MenuItems(1).Enabled = True
                            End If
                        End If
                    End If
                End If
            Next

        Else
            lDownloadAllowed = Me.Controller.Selection IsNot Nothing AndAlso Me.Controller.Selection.Count > 0
        End If

        'No upload for multivalue intervals
        If Me.Controller.Context.ValueSource.SupportsValidations = SELTSupport.None Then
            ' Without validation support, download and upload are both switched off; otherwise
            ' tbiUpload keeps whatever state it already had.
            lDownloadAllowed = False
            tbiUpload.Enabled = False
        End If

        tbiDownLoad.Enabled = lDownloadAllowed
        tbiSelSave.Enabled = lDownloadAllowed

        tbiSelInclude.Enabled = lExcludePossible
        tbiSelExclude.Enabled = lIncludePossible
        tbiSelOffset.Enabled = lVarOffsetPossible

        'Set paste enable property
        lPasteAllowed = False
        ' The clipboard is read on every call. Paste needs text there and cut and copy need
        ' selected items, and both apply only when isEHP1 is set and the value source supports
        ' validations.
        lCopyData = GetClipboardData()
        lDataPresent = False

        If SELCapabilities.isEHP1 AndAlso Me.Controller.Context.ValueSource.SupportsValidations <> SELTSupport.None Then
            If lCopyData IsNot Nothing AndAlso Not lCopyData.Equals(String.Empty) Then
                lPasteAllowed = True
            End If
            If lSelectedItems IsNot Nothing AndAlso lSelectedItems.Count > 0 Then
                lDataPresent = True
            End If
        End If
        ' set the menu items state
        If lMenuItemEnable Then

            If mController.AllowExclude() Then  'Includes Exclude options in the menu
                ' Save in the menu needs both download permission and favorites permission.
                cxmMenu.MenuItems(3).Enabled = lDownloadAllowed And lEnableFav

                ' The download and upload menu entries stay off while a hierarchy is active.
                If Not Me.Controller.Context.SelectionObject.IsHierarchyActive Then
                    cxmMenu.MenuItems(5).Enabled = lDownloadAllowed
                    cxmMenu.MenuItems(6).Enabled = tbiUpload.Enabled
                Else
                    cxmMenu.MenuItems(5).Enabled = False
                    cxmMenu.MenuItems(6).Enabled = False
                End If

                cxmMenu.MenuItems(8).Enabled = lVarOffsetPossible

                If SELCapabilities.isEHP1 Then
                    cxmMenu.MenuItems(10).Enabled = lDataPresent
                    cxmMenu.MenuItems(11).Enabled = lDataPresent
                    cxmMenu.MenuItems(12).Enabled = lPasteAllowed
                End If

            Else   'Removes the exclude options from menu
                cxmMenu.MenuItems(0).Enabled = lDownloadAllowed And lEnableFav

                If Not Me.Controller.Context.SelectionObject.IsHierarchyActive Then
                    cxmMenu.MenuItems(2).Enabled = lDownloadAllowed
                    cxmMenu.MenuItems(3).Enabled = tbiUpload.Enabled
                Else
                    cxmMenu.MenuItems(2).Enabled = False
                    cxmMenu.MenuItems(3).Enabled = False
                End If

                cxmMenu.MenuItems(5).Enabled = lVarOffsetPossible

                If SELCapabilities.isEHP1 Then
                    cxmMenu.MenuItems(7).Enabled = lDataPresent
                    cxmMenu.MenuItems(8).Enabled = lDataPresent
                    cxmMenu.MenuItems(9).Enabled = lPasteAllowed
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' True when the selection already holds this item with the opposite include/exclude flag, as
    ''' judged by the collection's Contains; the clone keeps the original item unchanged.
    ''' </summary>
    Private Function DoubleEntryPossible(ByVal iSelItem As ISelUISelectionItem, ByVal iSelItems As ISelUISelection) As Boolean
        Dim lCounterEntry As ISelUISelectionItem

        lCounterEntry = iSelItem.Clone()
        lCounterEntry.IsExcluded = Not lCounterEntry.IsExcluded
        If iSelItems.Contains(lCounterEntry) Then

            Return True
        End If
        Return False
    End Function

    ''Checks if the given item is a Hierarchy Variable(Operand..strucrures generated by Hierarchy Variables and EQ in mulitple Variables)
    'COR-2441 Checks the selection type for ranges Added this method
    Private Function IsOtherRange(ByVal lSelItem As ISelUISelectionItem, ByVal iVariables As ISelVariables) As Boolean
        ' True only for an LT, GT or LE item on a variable that is not allowed: such an item can be
        ' neither included nor excluded.
        Select Case lSelItem.OperatorType
            Case SELTOperatorType.LT, SELTOperatorType.GT, SELTOperatorType.LE
                'A Check added to handle Variables only,Hirachies,Folder Structures are not handled here
                If lSelItem.SelectionType = SelUISelectionType.VariableNode Or lSelItem.SelectionType = SelUISelectionType.VariableRange Or lSelItem.SelectionType = SelUISelectionType.VariableValue Then
                    'Checks if the variable is set or not
                    If Not IsVariableAllowed(lSelItem, Me.Controller.UpdateVariablesIfNeeded) Then
                        Return True
                    Else
                        'Set variable so return false
                        Return False
                    End If
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    ' Check if the given variable is set or not.
    'COR-2441 Checks for the parameter selection of the variable  only if there is any Parameter,then it returns TRUE
    'NO BREAK flag  value check taken care by Parameter selections (Single,Default,Multiples or Range values all)
    Private Function IsVariableAllowed(ByVal iSelItem As ISelUISelectionItem, ByVal iVariables As ISelVariables) As Boolean
        ' The variable comes from the first field flagged as a variable, in the order hierarchy
        ' name, version, date-to, then the low value if present. It is allowed when its parameter
        ' selection is Single, Multiple or OptionalSingle; any other kind, no matching variable,
        ' or a Tag that is not a full selected value gives False.
        Dim lVariable As ISelVariable = Nothing

        If TypeOf (iSelItem.Tag) Is ISelFullSelectedValue Then
            Dim lSelValues As ISelFullSelectedValue
            lSelValues = CType(iSelItem.Tag, ISelFullSelectedValue)
            If lSelValues.HierNameFlag = SELTLowHighFlag.Variable Then
                lVariable = iVariables.Item(lSelValues.HierName)
            ElseIf lSelValues.HierVersionFlag = SELTLowHighFlag.Variable Then
                lVariable = iVariables.Item(lSelValues.HierVersion)
            ElseIf lSelValues.HierDateToFlag = SELTLowHighFlag.Variable Then
                lVariable = iVariables.Item(lSelValues.HierDateTo)
            ElseIf lSelValues.ValueLowInt IsNot Nothing Then
                lVariable = iVariables.Item(lSelValues.ValueLowInt)
            End If
            If (Not lVariable Is Nothing) Then
                If (lVariable.ParameterSelection = SELTParameterSelection.Single Or _
                    lVariable.ParameterSelection = SELTParameterSelection.Multiple Or _
                    lVariable.ParameterSelection = SELTParameterSelection.OptionalSingle) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Flips the selected items through the controller, then recomputes enablement at once because
    ''' the items' excluded flags have changed.
    ''' </summary>
    Private Sub OnIncludeExclude(ByVal pExclude As Boolean)
        Dim lSelectedItems As SelUISelection

        lSelectedItems = mSelectionView.SelectedItems
        If (lSelectedItems Is Nothing) OrElse _
            (lSelectedItems.Count = 0) Then
            Exit Sub
        End If

        mController.IncludeExcludeSelectionItems(lSelectedItems, pExclude)
        OnSelectedSelectionItemsChanged()
    End Sub

    ''' <summary>
    ''' Copies the top row's left edges and widths to the middle row so both rows stay in columns;
    ''' the outer middle container follows only on request, as in DoInitialLayout.
    ''' </summary>
    Private Sub HCascadePanelRealignFromTop(ByVal pRealignContainer As Boolean)
        pnlAreaMiddleLeft.Left = pnlAreaTopLeft.Left
        pnlAreaMiddleLeft.Width = pnlAreaTopLeft.Width
        pnlAreaMiddleRight.Left = pnlAreaTopRight.Left
        pnlAreaMiddleRight.Width = pnlAreaTopRight.Width
        If pRealignContainer Then
            pnlAreaMiddle.Left = pnlAreaTop.Left
            pnlAreaMiddle.Width = pnlAreaTop.Width
        End If
    End Sub

    ''' <summary>
    ''' The right pane starts where the left ends and takes the rest of the form minus the padding
    ''' and 2 more pixels; e.g. form 820, left 312 and padding, say, 20 give right 486.
    ''' </summary>
    Private Sub HRealignFromNewLeftWidth(ByVal pNewLeftWidth As Integer)
        pnlAreaTopLeft.Width = pNewLeftWidth

        pnlAreaTopRight.Left = pnlAreaTopLeft.Width
        pnlAreaTopRight.Width = Me.Width - pnlAreaTopLeft.Width - SelUILayout.FormRightBorderPadding - 2
        HCascadePanelRealignFromTop(False)
    End Sub

    ''' <summary>
    ''' Order matters: tools must exist before ShowCurrentTool and ChangeDisplayMode use them, and
    ''' InitExpansion sets mExpanded before DoInitialLayout reads it. The context menu is built last
    ''' and refreshes enablement once more against the real menu. Running the method again rebuilds
    ''' the tools and the menu from scratch.
    ''' </summary>
    Private Sub InitFromController()
        AddTools()
        ShowCurrentTool()
        InitExpansion()
        InitDisplayMode()
        InitButtonStates()
        DoInitialLayout()
        ' initialize localized texts
        InitHelp()
        InitTexts()
        InitializeContextMenu()
        InitTabOrder()
    End Sub

    ''' <summary>
    ''' Tab indices follow the visual flow from the tool area to the selection area to the bottom
    ''' buttons; within a container, lower values receive focus first.
    ''' </summary>
    Private Sub InitTabOrder()
        Me.pnlAreaTop.TabIndex = 100
        Me.cmbTools.TabIndex = 101
        Me.pnlAreaTopLeft.TabIndex = 110
        Me.pnlAreaTopRight.TabIndex = 120
        Me.pnlAreaMiddle.TabIndex = 200
        Me.pnlAreaMiddleLeft.TabIndex = 210
        Me.pnlAreaMiddleRight.TabIndex = 250
        Me.pnlAreaVBar.TabIndex = 260
        Me.btnAddToSel.TabIndex = 261
        Me.btnDelFromSel.TabIndex = 262
        Me.mSelectionView.TabIndex = 270
        Me.pnlAreaSelHeader.TabIndex = 265
        Me.pnlAreaSelFooter.TabIndex = 290
        Me.pnlAreaBottom.TabIndex = 300
        Me.btnOK.TabIndex = 301
        Me.btnCancel.TabIndex = 302
        Me.btnHelp.TabIndex = 303
        Me.btnToggleMoreLess.TabIndex = 304
    End Sub

    ''' <summary>
    ''' Rebuilds the menu on every call. The include/exclude pair and its separator exist only with
    ''' AllowExclude, and cut, copy and paste only with isEHP1. OnSelectedSelectionItemsChanged
    ''' addresses these items by position, so any change of order here must be mirrored there.
    ''' </summary>
    Private Sub InitializeContextMenu()

        'Create menu items and Add them to context menu control genericly
        cxmMenu.MenuItems.Clear()

        Dim lSubMenu1 As MenuItem = New MenuItem(SELTexts.IncludeSelections, New EventHandler(AddressOf tbiSelInclude_Click))
        Dim lSubMenu2 As MenuItem = New MenuItem(SELTexts.ExcludeSelections, New EventHandler(AddressOf tbiSelExclude_Click))

        Dim lSeparatorAfterExclude As MenuItem = New MenuItem(CONTEXT_MENU_SEPARATOR)
        Dim lSubMenu3 As MenuItem = New MenuItem(SELTexts.SaveSelections, New EventHandler(AddressOf tbiSelSave_Click))

        Dim lSeparatorBeforeDownload As MenuItem = New MenuItem(CONTEXT_MENU_SEPARATOR)
        Dim lSubMenu4 As MenuItem = New MenuItem(SELTexts.DownloadSelections, New EventHandler(AddressOf tbiDownLoad_Click))
        Dim lSubMenu5 As MenuItem = New MenuItem(SELTexts.UploadSelections, New EventHandler(AddressOf tbiUpload_Click))

        Dim lSeparatorBeforeOffset As MenuItem = New MenuItem(CONTEXT_MENU_SEPARATOR)
        Dim lSubMenu6 As MenuItem = New MenuItem(SELTexts.SetVariableOffset, New EventHandler(AddressOf tbiSelOffset_Click))

        Dim lSeparatorBeforeCut As MenuItem = New MenuItem(CONTEXT_MENU_SEPARATOR)
        Dim lSubMenu7 As MenuItem = New MenuItem(SELTexts.Cut, New EventHandler(AddressOf menuCut_Click))
        Dim lSubMenu8 As MenuItem = New MenuItem(SELTexts.Copy, New EventHandler(AddressOf menuCopy_Click))
        Dim lSubMenu9 As MenuItem = New MenuItem(SELTexts.Paste, New EventHandler(AddressOf menuPaste_Click))

        If mController.AllowExclude() Then
            cxmMenu.MenuItems.Add(lSubMenu1)
            cxmMenu.MenuItems.Add(lSubMenu2)
            cxmMenu.MenuItems.Add(lSeparatorAfterExclude)
        End If

        cxmMenu.MenuItems.Add(lSubMenu3)
        cxmMenu.MenuItems.Add(lSeparatorBeforeDownload)
        cxmMenu.MenuItems.Add(lSubMenu4)
        cxmMenu.MenuItems.Add(lSubMenu5)
        cxmMenu.MenuItems.Add(lSeparatorBeforeOffset)
        cxmMenu.MenuItems.Add(lSubMenu6)

        If SELCapabilities.isEHP1 Then
            cxmMenu.MenuItems.Add(lSeparatorBeforeCut)
            cxmMenu.MenuItems.Add(lSubMenu7)
            cxmMenu.MenuItems.Add(lSubMenu8)
            cxmMenu.MenuItems.Add(lSubMenu9)
        End If

        'Assign the menu to treeview context menu
        mSelectionView.ContextMenu = cxmMenu

        OnSelectedSelectionItemsChanged()  'This call is needed to Enable/Disable Include/Exclude Events

    End Sub

    ''' <summary>
    ''' The form's help file comes from SELHelp and opens at its index.
    ''' </summary>
    Private Sub InitHelp()

        hlpSelDialogForm.HelpNamespace = SELHelp.GetHelpForSelectorForm()

        Me.hlpSelDialogForm.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Index)
    End Sub

    Private Sub InitTexts()

        ' initialize localized texts
        Me.tbiDisplayText.Text = SELTexts.TextDisplay
        Me.tbiDisplayKeyText.Text = SELTexts.KeyTextDisplay
        Me.tbiDisplayTextKey.Text = SELTexts.TextKeyDisplay
        Me.tbiDisplayKey.Text = SELTexts.KeyDisplay

    End Sub

    ''' <summary>
    ''' Called once from the constructor before any controller exists, so it sets only
    ''' controller-independent texts, tooltips, toolbar images and accessible names.
    ''' </summary>
    Private Sub Init()

        ' disable all layout properties in the designer
        DisablePanelLayoutProps(pnlAreaTop)
        DisablePanelLayoutProps(pnlAreaTopLeft)
        DisablePanelLayoutProps(pnlAreaTopRight)
        DisablePanelLayoutProps(pnlAreaMiddle)
        DisablePanelLayoutProps(pnlAreaBottom)
        DisablePanelLayoutProps(pnlAreaMiddleLeft)
        DisablePanelLayoutProps(pnlAreaMiddleRight)
        DisablePanelLayoutProps(pnlAreaVBar)
        DisablePanelLayoutProps(pnlAreaSelHeader)
        DisablePanelLayoutProps(pnlAreaSelFooter)

        ' initialize localized texts
        Me.lblSelection.Text = SELTexts.Selection
        Me.btnOK.Text = SELTexts.Ok
        Me.btnCancel.Text = SELTexts.Cancel
        Me.btnHelp.Text = SELTexts.Help
        Me.lblSelectTool.Text = SELTexts.Show
        ' The designer reads the label before its text is set, so the name is taken again here.
        Me.cmbTools.AccessibleName = Me.lblSelectTool.Text
        Me.lblChangeOrder.Text = SELTexts.ChangeOrder

        ttDialog.SetToolTip(Me.btnOK, SELTexts.OkToolTip)
        ttDialog.SetToolTip(Me.btnCancel, SELTexts.CancelToolTip)
        ttDialog.SetToolTip(Me.btnHelp, SELTexts.HelpToolTip)

        Me.btnAddToSel.Text = String.Empty
        Me.picAddToSel.Image = BExSharedImageList.SmallImageList.Images(20)
        Me.btnDelFromSel.Text = String.Empty
        Me.picDelFromSel.Image = BExSharedImageList.SmallImageList.Images(19)

        ' initialize toolbars:
        Me.tbiDisplay.Tooltip = SELTexts.DisplayKeyText
        Me.tbiDisplay.ImageList = BExSharedImageList.SmallImageList
        Me.tbiDisplay.ImageIndex = 30
        Me.tbiSettings.Tooltip = SELTexts.SettingsToolTip
        Me.tbiSettings.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSettings.ImageIndex = 11

        Me.tbiUpload.Tooltip = SELTexts.UploadToolTip
        Me.tbiUpload.ImageList = BExSharedImageList.SmallImageList
        Me.tbiUpload.ImageIndex = 20

        Me.tbiDownLoad.Tooltip = SELTexts.DownloadToolTip
        Me.tbiDownLoad.ImageList = BExSharedImageList.SmallImageList
        Me.tbiDownLoad.ImageIndex = 19

        Me.tbiSelSave.Tooltip = SELTexts.SaveSelectionToolTip
        Me.tbiSelSave.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelSave.ImageIndex = 150

        Me.tbiSelOffset.Tooltip = SELTexts.SetVariableOffsetToolTip
        Me.tbiSelOffset.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelOffset.ImageIndex = 297

        Me.tbiSelMoveUp.Tooltip = SELTexts.UpToolTip
        Me.tbiSelMoveUp.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelMoveUp.ImageIndex = 22

        Me.tbiSelMoveDown.Tooltip = SELTexts.DownToolTip
        Me.tbiSelMoveDown.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelMoveDown.ImageIndex = 18

        Me.tbiSelMoveTop.Tooltip = SELTexts.TopToolTip
        Me.tbiSelMoveTop.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelMoveTop.ImageIndex = 21

        Me.tbiSelMoveBottom.Tooltip = SELTexts.BottomToolTip
        Me.tbiSelMoveBottom.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelMoveBottom.ImageIndex = 17

        Me.tbiSelInclude.Tooltip = SELTexts.IncludeInSelection
        Me.tbiSelInclude.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelInclude.ImageIndex = 296

        Me.tbiSelExclude.Tooltip = SELTexts.ExcludeFromSelection
        Me.tbiSelExclude.ImageList = BExSharedImageList.SmallImageList
        Me.tbiSelExclude.ImageIndex = 295

        Me.btnAddToSel.AccessibleName = SELTexts.MoveToSelection
        Me.picAddToSel.AccessibleName = SELTexts.MoveToSelection
        Me.btnDelFromSel.AccessibleName = SELTexts.RemoveFromSelection
        Me.picDelFromSel.AccessibleName = SELTexts.RemoveFromSelection

    End Sub

    ''' <summary>
    ''' Sets the pane widths for the current mode and sizes the form from them. Anchors are forced
    ''' to Top|Left meanwhile so that width changes do not stretch anchored panels, then restored.
    ''' mProgrammaticResize keeps the Resize handler from re-splitting.
    ''' </summary>
    Private Sub DoInitialLayout()
        Dim lSavTop As AnchorStyles
        Dim lSavMiddle As AnchorStyles
        Dim lSavTopLeft As AnchorStyles
        Dim lSavMiddleLeft As AnchorStyles
        Dim lSavTopRight As AnchorStyles
        Dim lSavMiddleRight As AnchorStyles

        ' Set anchors to "Top\Left" before width settings
        mProgrammaticResize = True
        lSavTop = Me.pnlAreaTop.Anchor
        lSavMiddle = Me.pnlAreaMiddle.Anchor
        lSavTopLeft = Me.pnlAreaTopLeft.Anchor
        lSavMiddleLeft = Me.pnlAreaMiddleLeft.Anchor
        lSavTopRight = Me.pnlAreaTopRight.Anchor
        lSavMiddleRight = Me.pnlAreaMiddleRight.Anchor
        Me.pnlAreaTop.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        Me.pnlAreaMiddle.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        Me.pnlAreaTopLeft.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        Me.pnlAreaMiddleLeft.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        Me.pnlAreaTopRight.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        Me.pnlAreaMiddleRight.Anchor = AnchorStyles.Left Or AnchorStyles.Top

        ' adjust width
        If mExpanded = True Then
            ' Each mode starts from fixed initial widths and its own MinimumSize, which bounds
            ' later user resizes.
            pnlAreaTopLeft.Width = SelUILayout.LeftAreaInitialWidthExpanded
            pnlAreaTopRight.Width = SelUILayout.RightAreaInitialWidthExpanded
            MinimumSize = New System.Drawing.Size(SelUILayout.FormMinWidthExpanded, SelUILayout.FormMinHeight)
        Else
            ' Hidden before it shrinks to nothing, or Mono takes the zero width for the new anchor
            ' distances of the selection pane's controls, which then outgrow it once expanded.
            Me.pnlAreaMiddleRight.Visible = False
            pnlAreaTopLeft.Width = SelUILayout.LeftAreaInitialWidthSimple
            pnlAreaTopRight.Width = 0
            MinimumSize = New System.Drawing.Size(SelUILayout.FormMinWidthSimple, SelUILayout.FormMinHeight)
        End If

        ' E.g. collapsed, with the left pane at x 0 and width L: the right pane starts at L with
        ' width 0, the top row is L wide, and the form becomes L plus the padding.
        pnlAreaTopRight.Left = pnlAreaTopLeft.Left + pnlAreaTopLeft.Width
        pnlAreaTop.Width = pnlAreaTopRight.Left + pnlAreaTopRight.Width
        HCascadePanelRealignFromTop(True)
        ' This assignment raises Resize, which mProgrammaticResize suppresses.
        Me.Width = pnlAreaTop.Width + SelUILayout.FormRightBorderPadding

        ' reset anchors to original values after width init
        Me.pnlAreaTop.Anchor = lSavTop
        Me.pnlAreaMiddle.Anchor = lSavMiddle
        Me.pnlAreaTopLeft.Anchor = lSavTopLeft
        Me.pnlAreaMiddleLeft.Anchor = lSavMiddleLeft
        Me.pnlAreaTopRight.Anchor = lSavTopRight
        Me.pnlAreaMiddleRight.Anchor = lSavMiddleRight
        mProgrammaticResize = False

        If mExpanded Then
            btnToggleMoreLess.Text = "<< " & SELTexts.Less
        Else
            btnToggleMoreLess.Text = SELTexts.More & " >>"
        End If

        ' button toolbar at right (in mExpanded part)
        If mController.AllowExclude() Then
            tbiSelInclude.Visible = True
            tbiSelExclude.Visible = True
        Else
            tbiSelInclude.Visible = False
            tbiSelExclude.Visible = False
        End If

        ' display toolbar above tool - selector (in top left panel)
        If Not mExpanded Then
            ' The display toolbar sits at the top right of the left pane when collapsed and at x
            ' 42 in the right pane when expanded. It moves only if it is in the other pane, so
            ' repeated calls leave it in place. Its anchor is cleared before reparenting and set
            ' after positioning.
            If (pnlAreaTopRight.Controls.Contains(tbDisplay)) Then
                tbDisplay.Anchor = AnchorStyles.None
                pnlAreaTopRight.Controls.Remove(tbDisplay)
                pnlAreaTopLeft.Controls.Add(tbDisplay)
                tbDisplay.Location = New System.Drawing.Point(pnlAreaTopLeft.Width - tbDisplay.Width, 3)
                tbDisplay.Anchor = AnchorStyles.Right Or AnchorStyles.Top
                tbDisplay.BringToFront()
                ' The combo fills the gap between the label and the toolbar, less 6 pixels; e.g.
                ' label at x 8 and 40 wide with the toolbar at x 200 gives 146.
                Me.cmbTools.Width = tbDisplay.Left - (Me.lblSelectTool.Left + Me.lblSelectTool.Width) - 6
            End If
        Else
            If (pnlAreaTopLeft.Controls.Contains(tbDisplay)) Then
                tbDisplay.Anchor = AnchorStyles.None
                pnlAreaTopLeft.Controls.Remove(tbDisplay)
                pnlAreaTopRight.Controls.Add(tbDisplay)
                tbDisplay.Location = New System.Drawing.Point(42, 3)
                tbDisplay.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                tbDisplay.BringToFront()
                Me.cmbTools.Width = Me.pnlAreaTopLeft.Width - (Me.lblSelectTool.Left + Me.lblSelectTool.Width)
            End If
        End If

        ' The selection pane is shown only after the widths are final, matching the hide done
        ' before it shrank.
        If mExpanded Then
            Me.pnlAreaMiddleRight.Visible = True
        Else
            Me.pnlAreaMiddleRight.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Cycle for the toolbar button: Default, Text, KeyText, TextKey, Key, then back to Default;
    ''' unknown modes restart at Default.
    ''' </summary>
    Private Function GetNextDisplayMode(ByVal iMode As SelUIDisplayMode) As SelUIDisplayMode
        Select Case iMode
            Case SelUIDisplayMode.Default
                Return SelUIDisplayMode.Text
            Case SelUIDisplayMode.Key
                Return SelUIDisplayMode.Default
            Case SelUIDisplayMode.KeyText
                Return SelUIDisplayMode.TextKey
            Case SelUIDisplayMode.Text
                Return SelUIDisplayMode.KeyText
            Case SelUIDisplayMode.TextKey
                Return SelUIDisplayMode.Key
            Case Else
                Return SelUIDisplayMode.Default
        End Select
    End Function

    ''' <summary>
    ''' Buttons are placed right to left with 6-pixel gaps. A hidden toggle is parked at the panel
    ''' width plus 4, so Help's right edge lands where the visible toggle's would be; e.g. panel 500
    ''' and Help 75 wide give Help at 423, ending at 498.
    ''' </summary>
    Private Sub InitExpansion()
        mExpanded = mController.InitiallyExpanded
        If mController.CanToggleExpanded Then
            btnToggleMoreLess.Visible = True
            btnToggleMoreLess.Left = pnlAreaBottom.Width - btnToggleMoreLess.Width - 2
        Else
            btnToggleMoreLess.Visible = False
            btnToggleMoreLess.Left = pnlAreaBottom.Width + (6 - 2)
        End If

        btnHelp.Left = btnToggleMoreLess.Left - btnHelp.Width - 6
        btnCancel.Left = btnHelp.Left - btnCancel.Width - 6
        btnOK.Left = btnCancel.Left - btnOK.Width - 6
    End Sub

    ''' <summary>
    ''' The initial mode comes from the controller and the text type from the selection object.
    ''' </summary>
    Private Sub InitDisplayMode()
        ChangeDisplayMode(mController.DisplayMode, mController.Context.SelectionObject.TextType)
    End Sub

    Private Sub InitButtonStates()
        ' to initialize button behind selection toolbar
        OnSelectedSelectionItemsChanged()
    End Sub

    ''' <summary>
    ''' Unchecks every display button and checks the one for the new mode, then pushes mode and text
    ''' type to the controller, the selection view and each tool control. The window title,
    ''' accessible texts and the context's display format follow the new mode. mToolControls must
    ''' already be filled by AddTools.
    ''' </summary>
    Private Sub ChangeDisplayMode(ByVal pNewMode As SelUIDisplayMode, ByVal pTextType As SELTTextType)
        Me.tbiDisplayDefault.Checked = (pNewMode = SelUIDisplayMode.Default)
        Me.tbiDisplayText.Checked = False
        Me.tbiDisplayKey.Checked = False
        Me.tbiDisplayTextKey.Checked = False
        Me.tbiDisplayKeyText.Checked = False
        GetDisplayModeButton(pNewMode).Checked = True
        mController.DisplayMode = pNewMode
        mController.DisplayTextType = pTextType
        mSelectionView.DisplayMode = pNewMode
        For Each lTool As SelUICtrlToolBase In Me.mToolControls
            lTool.DisplayTextType = pTextType
            lTool.DisplayMode = pNewMode
        Next

        ' Set title including info object name
        Text = SELTexts.SelectorWindowTitle & " " & SelUIGlobal.DisplayText(Me.Controller.Context.SelectionObject.TechName, Me.Controller.Context.SelectionObject.DisplayText, pNewMode, False)

        'set accessible name and description for selector dialog for screen Readers
        Me.AccessibleName = Me.Text
        Me.AccessibleDescription = Me.Text

        ' set presentation type in selection context for settings dialog
        Me.Controller.Context.DisplayFormat = SelUIUtil.ToPresentationType(pNewMode)
    End Sub

    ''' <summary>
    ''' Unknown modes map to the Default button, as in GetNextDisplayMode.
    ''' </summary>
    Private Function GetDisplayModeButton(ByVal pMode As SelUIDisplayMode) As BarItem
        Select Case pMode
            Case SelUIDisplayMode.Default
                Return tbiDisplayDefault
            Case SelUIDisplayMode.Text
                Return tbiDisplayText
            Case SelUIDisplayMode.Key
                Return tbiDisplayKey
            Case SelUIDisplayMode.TextKey
                Return tbiDisplayTextKey
            Case SelUIDisplayMode.KeyText
                Return tbiDisplayKeyText
            Case Else
                Return tbiDisplayDefault
        End Select
    End Function

    ''' <summary>
    ''' Removes only the panel border; other layout properties stay as designed.
    ''' </summary>
    Private Sub DisablePanelLayoutProps(ByVal pPanel As Panel)
        pPanel.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Rebuilds the combo and the tool pane from the controller's tools. Each known tool type gets
    ''' a new control with its own controller that shares the dialog's context. Unhandled tool types
    ''' still appear in the combo, and GetCurrentToolControl then falls back to single values.
    ''' </summary>
    Private Sub AddTools()
        Dim lTool As SelUITool

        Me.cmbTools.Items.Clear()
        Me.pnlAreaMiddleLeft.Controls.Clear()

        mToolControls = New Collection
        For Each lTool In mController.Tools
            cmbTools.Items.Add(lTool)

            Select Case lTool.ToolType
                Case SelUIToolType.SingleValues
                    mToolSingleValues = New SelUICtrlToolSingleValues
                    mToolSingleValues.Controller = New SelUIToolSingleValuesController(lTool, mController.Context)
                    mToolControls.Add(mToolSingleValues)
                    AddToolCtrlToContainer(mToolSingleValues)

                Case SelUIToolType.ValueRanges
                    mToolRanges = New SelUICtrlToolRanges
                    mToolRanges.Controller = New SelUIToolRangesController(lTool, mController.Context)
                    mToolControls.Add(mToolRanges)
                    AddToolCtrlToContainer(mToolRanges)

                Case SelUIToolType.Favorites
                    mToolFavorites = New SelUICtrlToolPersonalSelection
                    mToolFavorites.Controller = New SelUIToolPersonalSelectionController(lTool, mController.Context)
                    mToolControls.Add(mToolFavorites)
                    AddToolCtrlToContainer(mToolFavorites)


                Case SelUIToolType.History
                    mToolHistory = New SelUICtrlToolPersonalSelection
                    mToolHistory.Controller = New SelUIToolPersonalSelectionController(lTool, mController.Context)
                    mToolControls.Add(mToolHistory)
                    AddToolCtrlToContainer(mToolHistory)

                Case SelUIToolType.Variables
                    mToolVariables = New SelUICtrlToolVariables
                    mToolVariables.Controller = New SelUIToolVariablesController(lTool, mController.Context)
                    mToolControls.Add(mToolVariables)
                    AddToolCtrlToContainer(mToolVariables)

            End Select
        Next lTool
    End Sub

    ''' <summary>
    ''' Each tool starts hidden and docked to fill the pane; ShowCurrentToolControl decides which
    ''' one is visible.
    ''' </summary>
    Private Sub AddToolCtrlToContainer(ByVal pCtrlTool As Control)
        pCtrlTool.Visible = False
        Me.pnlAreaMiddleLeft.Controls.Add(pCtrlTool)
        pCtrlTool.Dock = DockStyle.Fill
        ' The tool loads on a worker thread before it is shown; its handle must exist by then so
        ' that InvokeRequired sends the loaded data back to this thread (Mono does not look at
        ' the parent's handle for a control without one).
        Dim lHandle As IntPtr = pCtrlTool.Handle
    End Sub

    ''' <summary>
    ''' Setting SelectedItem to a different tool raises SelectedIndexChanged, which writes the same
    ''' tool back to the controller.
    ''' </summary>
    Private Sub ShowCurrentTool()
        cmbTools.SelectedItem = mController.CurrentTool
        ShowCurrentToolControl()
    End Sub

    ''' <summary>
    ''' Hides all tool controls, then brings the current one to the front, reloads it, focuses it
    ''' and shows it. GetCurrentToolControl is re-evaluated on each line and relies on the tool
    ''' fields set by AddTools.
    ''' </summary>
    Private Sub ShowCurrentToolControl()
        ' Hide all tool ctrls
        For Each lCtrlTool As Control In pnlAreaMiddleLeft.Controls
            lCtrlTool.Visible = False
        Next
        ' Show specific tool ctrl
        GetCurrentToolControl.BringToFront()
        GetCurrentToolControl.UpdateData()
        GetCurrentToolControl.Focus()
        GetCurrentToolControl.Visible = True

    End Sub

    ''' <summary>
    ''' Maps the controller's current tool type to its control. A type with no control falls back to
    ''' single values, which is Nothing if the controller offered no single-values tool.
    ''' </summary>
    Private Function GetCurrentToolControl() As SelUICtrlToolBase
        Select Case mController.CurrentTool.ToolType
            Case SelUIToolType.SingleValues
                Return mToolSingleValues
            Case SelUIToolType.ValueRanges
                Return mToolRanges
            Case SelUIToolType.Favorites
                Return mToolFavorites
            Case SelUIToolType.History
                Return mToolHistory
            Case SelUIToolType.Variables
                Return mToolVariables
            Case Else
                Return mToolSingleValues
        End Select
    End Function

    ' Redisplay the selection (when changed)
    Private Sub ShowCurrentSelection()
        mSelectionView.DisplaySelection(mController.Selection)
    End Sub

    ''' <summary>
    ''' Records the final selection plus any value sets the user took from the favorites and history
    ''' tools; absent tools and null or empty lists are skipped.
    ''' </summary>
    Private Sub UpdateHistory()
        Dim lValueList As ISelPersonalValues

        ' update current selection
        If Not mController.Selection Is Nothing Then
            mController.UpdateHistory(mController.Selection)
        End If

        ' update selections added in tools
        If Not mToolFavorites Is Nothing Then
            lValueList = mToolFavorites.UsedValueSets
            If Not lValueList Is Nothing AndAlso lValueList.Count > 0 Then
                mController.UpdateHistory(lValueList)
            End If
        End If
        If Not mToolHistory Is Nothing Then
            lValueList = mToolHistory.UsedValueSets
            If Not lValueList Is Nothing AndAlso lValueList.Count > 0 Then
                mController.UpdateHistory(lValueList)
            End If
        End If
    End Sub

    ' Constructor
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Mono measures the designer's font 6 pixels wide instead of 5 and widens the controls on
        ' load, past the fixed widths DoInitialLayout sets (the OK button fell off the form).
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Me.AutoScale = False

        ' Add any initialization after the InitComponent() call
        Init()

    End Sub

    ''' <summary>
    ''' The first WM_SHOWWINDOW runs InitFromController unless mLoaded is already set, then sets
    ''' the flag so later messages skip it. The base WndProc still runs for every message.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' ON Windows XP SP2 and .NET Framework 1.1, Form_Load event has issues which is handled here
        ' Add requested dialog data      
        If m.Msg = WM_SHOWWINDOW Then
            If Not mLoaded Then
                ' .... window initializing....                      
                InitFromController()

                'set the loadedFlag
                mLoaded = True
            End If
        End If

        MyBase.WndProc(m)

    End Sub

    ''' <summary>
    ''' Enter clicks the add button while the direct input box has the focus. Mono moves the focus
    ''' to the accept button before it clicks it, and the box's Leave has by then swapped the add
    ''' button for OK, so Mono clicked nothing; this clicks it as .NET does.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter AndAlso AcceptButton Is btnAddToSel Then
            btnAddToSel.PerformClick()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region '"Methods"

End Class
