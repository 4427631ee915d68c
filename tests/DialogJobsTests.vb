''' <summary>
''' The value dialog's jobs, each through the form's own handlers and methods or the dialog
''' controller, as SelUIDialog.ShowSelector joins them: the form is shown without waiting, its
''' tools load on their threads and this thread pumps their results in. The user's personal
''' file goes to a temporary folder.
''' </summary>
Public Class DialogJobsTests
    Inherits PersonalDataTests

    ''' <summary>
    ''' This is the row text the variables tool shows for the single-value variable: its text, then
    ''' its technical name in brackets. Seeing it means the tool's rows have loaded.
    ''' </summary>
    Private Const cSINGLE_VARIABLE As String = "Country (single value) [ZCOUNTRY_SV]"
    ''' <summary>
    ''' Both are set by Open; jobs that never call Open leave them Nothing.
    ''' </summary>
    Private mDialog As SelUIDialog
    Private mForm As SelUIDialogForm

    Public Overrides Sub Dispose()
        ' Closes only a form that Open created and nothing has disposed yet, and does so before
        ' the base class's own cleanup runs.
        If mForm IsNot Nothing AndAlso Not mForm.IsDisposed Then mForm.Close()
        MyBase.Dispose()
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' The dialog form as ShowSelector shows it: the host allows the tools and excluding,
    ''' pre-selections are handed in before the context (as the drop-down box does), the form is
    ''' shown and its start tool's values are loaded.
    ''' </summary>
    Private Function Open(ByVal iPreSelections As String) As SelUIDialogForm
        ' The With block allows excluding, the three optional tools, and multiple values and
        ' ranges. The first job expects these as the five tool entries.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, "0COUNTRY")
        With lContext.SelectionObject
            .AllowExcludeOption = True
            .AllowFavourites = True
            .AllowHistory = True
            .AllowVariables = True
            .ValueMultiplicity = SELTMultiplicity.Multiple
            .RangeMultiplicity = SELTMultiplicity.Multiple
        End With
        mDialog = New SelUIDialog
        ' An empty string leaves Selections unset. Other text is parsed as typed input with ";"
        ' between entries, so "!FR" gives an excluded entry.
        If iPreSelections <> "" Then mDialog.Selections = SELConvert.ToSelectedValues(iPreSelections, lContext.SelectionObject, ";", False, False)
        mDialog.SelectorContext = lContext
        ' The form is not public on the dialog, so it is read by reflection.
        mForm = CType(Member(mDialog, "mDialogForm"), SelUIDialogForm)
        ' The context's selections are turned into UI items and handed in before Show. Show
        ' returns at once, so this thread stays free to pump the tool's results.
        mForm.InitialDataDisplay(SelUIUtil.ConvertSelections(lContext.Selections, lContext.SelectionObject))
        mForm.Show()
        ' More than one row means the start tool's values have arrived. If they do not within the
        ' default ten seconds, Open still returns and the job's own asserts fail.
        WaitFor(Function() Rows().Count > 1)
        Return mForm
    End Function

    ''' <summary>Switches to the variables tool as the tool list does and waits for its rows.</summary>
    Private Sub ShowVariables()
        ' Setting SelectedItem runs the combo box's change handling, as a user's pick would.
        mForm.cmbTools.SelectedItem = mForm.Controller.Tools(SelUIToolType.Variables)
        WaitFor(Function() Rows().Contains(cSINGLE_VARIABLE))
    End Sub

    ''' <summary>A private field, or the property VB makes of a WithEvents field.</summary>
    Private Shared Function Member(ByVal iObject As Object, ByVal iName As String) As Object
        ' NonPublic with Instance finds private members declared on the object's runtime type, not
        ' private members of its base classes.
        Dim lFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim lProperty As Reflection.PropertyInfo = iObject.GetType().GetProperty(iName, lFlags)
        ' The property is tried first because a WithEvents name is a property, and its getter
        ' returns the field's object.
        If lProperty IsNot Nothing Then Return lProperty.GetValue(iObject, Nothing)
        ' An unknown name makes GetField return Nothing, so the call ends in a
        ' NullReferenceException and the job fails.
        Return iObject.GetType().GetField(iName, lFlags).GetValue(iObject)
    End Function

    ''' <summary>Calls the form's private method (or handler) of that name.</summary>
    Private Function Run(ByVal iName As String, ParamArray iArgs() As Object) As Object
        Dim lFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' The first non-public instance method with that name and argument count is invoked.
        ' Protected overrides such as ProcessDialogKey are found as well. Arguments are matched by
        ' count only, not by type.
        For Each lMethod As Reflection.MethodInfo In GetType(SelUIDialogForm).GetMethods(lFlags)
            If lMethod.Name = iName AndAlso lMethod.GetParameters().Length = iArgs.Length Then Return lMethod.Invoke(mForm, iArgs)
        Next
        Throw New MissingMethodException(iName)
    End Function

    ''' <summary>Pumps the form's messages until the condition holds (at most iSeconds).</summary>
    Private Shared Sub WaitFor(ByVal iCondition As Func(Of Boolean), Optional ByVal iSeconds As Double = 10)
        Dim lEnd As Date = Date.Now.AddSeconds(iSeconds)
        ' The condition is checked before each pause, so a condition that is already true returns
        ' at once. On timeout the loop just ends, and the caller's asserts report the failure.
        While Not iCondition() AndAlso Date.Now < lEnd
            ' DoEvents runs queued messages on this thread, which is where the tools' results come
            ' in. The 10 ms sleep keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal iParent As Control) As List(Of T)
        Dim lFound As New List(Of T)
        For Each lChild As Control In iParent.Controls
            ' Control.Visible is False while any parent is hidden, so controls of tools not on
            ' screen are left out. The search still goes depth first into every child, and a
            ' match's own matching children are added after it.
            If TypeOf lChild Is T AndAlso lChild.Visible Then lFound.Add(CType(lChild, T))
            lFound.AddRange(Find(Of T)(lChild))
        Next
        Return lFound
    End Function

    ''' <summary>The rows of the table the current tool shows.</summary>
    Private Function Rows() As List(Of String)
        Dim lRows As New List(Of String)
        ' Only visible lists count, so after a tool switch the rows are those of the tool now
        ' shown. Each row is its item's first-column text.
        For Each lView As ListView In Find(Of ListView)(mForm.pnlAreaMiddleLeft)
            For Each lItem As ListViewItem In lView.Items
                lRows.Add(lItem.Text)
            Next
        Next
        Return lRows
    End Function

    ''' <summary>The texts of the top nodes of the trees under iParent.</summary>
    Private Shared Function Nodes(ByVal iParent As Control) As String()
        Dim lTexts As New List(Of String)
        For Each lTree As SelUICtrlTree In Find(Of SelUICtrlTree)(iParent)
            For Each lNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv In lTree.Nodes
                lTexts.Add(lNode.Text)
            Next
        Next
        Return lTexts.ToArray()
    End Function

    ''' <summary>Selects the selection pane's entry whose key is iKey.</summary>
    Private Sub SelectEntry(ByVal iKey As String)
        Dim lSelected As New SelUISelection
        For Each lItem As SelUISelectionItem In mForm.Controller.Selection
            ' Items are matched by key; an unknown key selects nothing instead of failing.
            If lItem.Key = iKey Then lSelected.Add(lItem)
        Next
        mForm.mSelectionView.SelectedItems = lSelected
    End Sub

    Private Function Keys() As String()
        Dim lKeys As New List(Of String)
        For Each lItem As SelUISelectionItem In mForm.Controller.Selection
            lKeys.Add(lItem.Key)
        Next
        Return lKeys.ToArray()
    End Function

    ''' <summary>
    ''' Drags the selection pane's entry iKey and drops it at the bottom edge of the entry
    ''' iBelowKey, through the pane's DragOver and DragDrop handlers while the stand-in tree
    ''' drags its own node.
    ''' </summary>
    Private Sub DropBelow(ByVal iKey As String, ByVal iBelowKey As String)
        Dim lFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim lTree As Syncfusion.Windows.Forms.Tools.TreeViewAdv = CType(Member(mForm.mSelectionView, "mTree"), Syncfusion.Windows.Forms.Tools.TreeViewAdv)
        Dim lDragged As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = Nothing
        Dim lTarget As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = Nothing
        For Each lNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv In lTree.Nodes
            If CType(lNode.Tag, SelUISelectionItem).Key = iKey Then lDragged = lNode
            If CType(lNode.Tag, SelUISelectionItem).Key = iBelowKey Then lTarget = lNode
        Next
        SelectEntry(iKey)
        Dim lX As Integer = lTree.ClientSize.Width \ 2
        Dim lY As Integer = -1
        ' Every pixel row at the middle column is tested and the last hit is kept, giving the
        ' target's bottom edge. A target drawn over rows 20 to 39 gives 39; a target not on screen
        ' leaves -1.
        For lRowY As Integer = 0 To lTree.ClientSize.Height - 1
            If lTree.GetNodeAtPoint(lX, lRowY) Is lTarget Then lY = lRowY
        Next
        Dim lPoint As Drawing.Point = lTree.PointToScreen(New Drawing.Point(lX, lY))
        Dim lData As New DataObject("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]", New Syncfusion.Windows.Forms.Tools.TreeNodeAdv() {lDragged})
        ' DragEventArgs takes screen coordinates, hence the PointToScreen above; Move is both
        ' allowed and chosen.
        Dim lArgs As New DragEventArgs(lData, 0, lPoint.X, lPoint.Y, DragDropEffects.Move, DragDropEffects.Move)
        Dim lOwnDrag As Reflection.FieldInfo = GetType(Syncfusion.Windows.Forms.Tools.TreeViewAdv).GetField("mDraggingOwnNodes", lFlags)
        ' The flag marks the drag as one of the tree's own nodes for the two handlers. Finally
        ' clears it even if a handler throws, so the tree is not left in that state.
        lOwnDrag.SetValue(lTree, True)
        Try
            GetType(SelUICtrlSelectionView).GetMethod("mTree_DragOver", lFlags).Invoke(mForm.mSelectionView, New Object() {lTree, lArgs})
            GetType(SelUICtrlSelectionView).GetMethod("mTree_DragDrop", lFlags).Invoke(mForm.mSelectionView, New Object() {lTree, lArgs})
        Finally
            lOwnDrag.SetValue(lTree, False)
        End Try
    End Sub

    Private Shared Function Entries(ByVal iValues As ISelFullSelectedValues) As String()
        Dim lEntries As New List(Of String)
        For Each lValue As ISelFullSelectedValue In iValues
            ' Each entry becomes one string of sign, operator and external low value, such as "E
            ' EQ FR", so a whole selection is compared in one assert.
            lEntries.Add(lValue.ValueSign & " " & lValue.ValueOperator & " " & lValue.ValueLowExt)
        Next
        Return lEntries.ToArray()
    End Function
#End Region

#Region "Jobs"
    <Fact>
    Public Sub OpensWithTheAllowedToolsAndShowsThePreSelections()
        Open("DE;FR")
        Dim lTools As New List(Of String)
        For Each lTool As Object In mForm.cmbTools.Items
            lTools.Add(lTool.ToString())
        Next
        ' The tools are expected in this fixed order. With pre-selections the selection pane is
        ' shown, and each typed entry's node shows its key both as text and in brackets.
        Assert.Equal({SELTexts.History, SELTexts.Favourites, SELTexts.SingleValues, SELTexts.Range, SELTexts.Variables}, lTools.ToArray())
        Assert.Equal(32, Rows().Count)
        Assert.True(mForm.pnlAreaMiddleRight.Visible)
        Assert.Equal({"DE [DE]", "FR [FR]"}, Nodes(mForm.mSelectionView))
    End Sub

    <Fact>
    Public Sub SwitchingToolsLoadsTheNewTool()
        Open("")
        ShowVariables()
        Assert.Contains(cSINGLE_VARIABLE, Rows())
        ' Find skips hidden controls, so a single visible tool under the panel shows the old tool
        ' was hidden when the variables tool came up.
        Dim lShown As List(Of SelUICtrlToolBase) = Find(Of SelUICtrlToolBase)(mForm.pnlAreaMiddleLeft)
        Assert.Equal(1, lShown.Count)
        Assert.IsType(Of SelUICtrlToolVariables)(lShown(0))
    End Sub

    <Fact>
    Public Sub EnterAfterDirectInputAddsIt()
        Open("DE")
        Dim lInput As TextBox = CType(Member(mForm, "mToolSingleValues"), SelUICtrlToolSingleValues).edtDirectInput
        ' The input must be the active control for Enter to count as direct input. The entry is
        ' then expected to be appended after the pre-selection, and the form to stay open.
        mForm.ActiveControl = lInput
        lInput.Text = "US"
        Run("ProcessDialogKey", Windows.Forms.Keys.Enter)
        Assert.Equal({"DE", "US"}, Keys())
        Assert.True(mForm.Visible)
    End Sub

    <Fact>
    Public Sub RemovesTheSelectedEntry()
        Open("DE;FR")
        SelectEntry("FR")
        ' Removing is expected to update both the controller's list and the pane's tree.
        Run("OnRemoveFromSelection")
        Assert.Equal({"DE"}, Keys())
        Assert.Equal({"DE [DE]"}, Nodes(mForm.mSelectionView))
    End Sub

    <Fact>
    Public Sub MovesTheSelectedEntry()
        Open("DE;FR;IT")
        SelectEntry("DE")
        ' Moving DE to the bottom turns DE, FR, IT into FR, IT, DE.
        Run("OnSelectionItemMove", SelUIItemMove.Bottom, 1)
        Assert.Equal({"FR", "IT", "DE"}, Keys())
    End Sub

    <Fact>
    Public Sub DroppingAnEntryBelowAnotherMovesItThere()
        Open("DE;FR;IT")
        ' DE dropped below FR gives FR, DE, IT.
        DropBelow("DE", "FR")
        Assert.Equal({"FR", "DE", "IT"}, Keys())
        ' Below the entry just before it, an entry is already where it would go.
        DropBelow("IT", "DE")
        Assert.Equal({"FR", "DE", "IT"}, Keys())
        ' IT dropped below FR lands between FR and DE.
        DropBelow("IT", "FR")
        Assert.Equal({"FR", "IT", "DE"}, Keys())
        ' FR dropped below DE goes after it, to the end.
        DropBelow("FR", "DE")
        Assert.Equal({"IT", "DE", "FR"}, Keys())
    End Sub

    <Fact>
    Public Sub ACopyOfAnEntryWithOffsetEqualsIt()
        Open("DE")
        Dim lItem As ISelUISelectionItem = mForm.Controller.Selection(0)
        lItem.HasOffset = True
        ' The clone must still equal the original once the offset flag is set.
        Assert.True(lItem.Clone().IsEqual(lItem))
    End Sub

    <Fact>
    Public Sub OffsetBeyondTheIntegerRangeIsKeptToTheRange()
        ' The offset form is used on its own, with a variable's name, its text and a start value
        ' of 2.
        Using lOffset As New SelUIFormVariableOffset("ZCOUNTRY_SV", "Country (single value)", 2)
            lOffset.Show()
            ' 3000000000 is above Integer.MaxValue (2147483647). OK is expected to keep
            ' OffsetValue at that maximum.
            lOffset.nudOffSetValue.Text = "3000000000"
            lOffset.btnOK.PerformClick()
            Assert.Equal(Integer.MaxValue, lOffset.OffsetValue)
        End Using
    End Sub

    <Fact>
    Public Sub ExcludesAndIncludesTheSelectedEntry()
        Open("DE;FR")
        SelectEntry("FR")
        ' FR is included, so only Exclude is offered. After switching, FR carries sign E while DE
        ' stays I, and Include becomes available.
        Assert.True(mForm.tbiSelExclude.Enabled)
        Assert.False(mForm.tbiSelInclude.Enabled)
        Run("OnIncludeExclude", True)
        Assert.Equal({"I EQ DE", "E EQ FR"}, Entries(SelUIUtil.ConvertSelections(mForm.Controller.Selection)))
        Assert.True(mForm.tbiSelInclude.Enabled)
    End Sub

    <Fact>
    Public Sub DisplayModeChangesEveryViewAndTheTitle()
        Open("DE")
        ' Key display is expected to reach the title, the selection tree and the tool's rows
        ' alike. The title ends in the characteristic's name in brackets, and nodes and rows show
        ' only the bracketed key.
        Run("tbiDisplayKey_Click", Nothing, EventArgs.Empty)
        Assert.Equal(SELTexts.SelectorWindowTitle & " [0COUNTRY]", mForm.Text)
        Assert.Equal({"[DE]"}, Nodes(mForm.mSelectionView))
        Assert.Contains("[AR]", Rows())
        ' The parent item steps on from [Key] to (default), which shows the text.
        Run("tbiDisplay_Click", Nothing, EventArgs.Empty)
        ' With text shown, the title carries the characteristic's text and the rows the value
        ' texts.
        Assert.Equal(SELTexts.SelectorWindowTitle & " Country", mForm.Text)
        Assert.Contains("Argentina", Rows())
    End Sub

    <Fact>
    Public Sub ChangedAttributesAreShownAsColumns()
        Open("")
        ' The attribute is made visible on the context's characteristic before the form is told of
        ' the change.
        mForm.Controller.Context.SelectionObject.Attributes("0CURRENCY").Visible = True
        Run("OnAttributesChanged")
        Dim lColumns As New List(Of String)
        ' Headers are collected afresh on each try, and only from lists holding more than one
        ' item, so a table still being refilled adds none. The new column is expected after
        ' Country and Continent.
        WaitFor(Function()
                    lColumns.Clear()
                    For Each lView As ListView In Find(Of ListView)(mForm.pnlAreaMiddleLeft)
                        For Each lColumn As ColumnHeader In lView.Columns
                            If lView.Items.Count > 1 Then lColumns.Add(lColumn.Text)
                        Next
                    Next
                    Return lColumns.Contains("Currency")
                End Function)
        Assert.Equal({"Country", "Continent", "Currency"}, lColumns.ToArray())
    End Sub

    <Fact>
    Public Sub SavedFavouriteIsListedByTheFavouritesTool()
        Open("DE;FR")
        mForm.cmbTools.SelectedItem = mForm.Controller.Tools(SelUIToolType.Favorites)
        Dim lFavourites As Control = CType(Member(mForm, "mToolFavorites"), Control)
        WaitFor(Function() Nodes(lFavourites).Length > 0)
        ' As OnSelectionSave does once the save dialog has its name.
        Dim lResult As New SelUISaveSelectionResult
        lResult.Value = New SelUIKeyTextValue(String.Empty, "Two")
        mForm.Controller.GetFavoritesList()
        mForm.Controller.SaveSelectionAsFavorite(mForm.Controller.Selection, lResult)
        WaitFor(Function() Nodes(lFavourites).Contains("Two [Two]"))
        Assert.Equal({"Two [Two]"}, Nodes(lFavourites))
        ' The new favourite is expected at position 1 of the fetched list, with one entry ahead of
        ' it.
        Assert.Equal("Two", mForm.Controller.GetFavoritesList()(1).Text)
    End Sub

    <Fact>
    Public Sub DownloadedSelectionUploadsAgain()
        Open("DE;!FR")
        Dim lSelection As SelUISelection = mForm.Controller.Selection
        ' The selection is expected to be downloadable. In key mode with a CRLF separator, each
        ' entry is one line, the excluded one prefixed with "!", and a separator follows the last
        ' line.
        Assert.True(CBool(Run("HandleDownloadableSelections", lSelection)))
        Dim lText As String = SelUIUtil.GetDisplayText(Nothing, SelUIUtil.ConvertSelections(lSelection), SelUIDisplayMode.Key, vbCrLf, False, False)
        Assert.Equal("DE" & vbCrLf & "!FR" & vbCrLf, lText)
        ' The upload joins the file's lines as ";DE;!FR;".
        Dim lContext As ISelContext = mForm.Controller.Context
        ' The leading and trailing separators leave empty pieces, which add no entries, so the
        ' upload gives back the included DE and the excluded FR.
        Dim lUploaded As ISelFullSelectedValues = SelUIUtil.ValidateValuesForFileUpLoad(";" & lText.Replace(vbCrLf, ";") & ";", lContext.SelectionObject, lContext.ValueSource, False, False)
        Assert.Equal({"I EQ DE", "E EQ FR"}, Entries(lUploaded))
    End Sub

    <Fact>
    Public Sub CutAndPasteMoveAnEntryThroughTheClipboard()
        Open("DE;FR")
        SelectEntry("FR")
        ' Cut removes the entry and Paste appends it again. The pasted node is expected to show
        ' the text France, where the typed pre-selection showed FR.
        Run("OnSelectionCut")
        Assert.Equal({"DE"}, Keys())
        Run("OnSelectionPaste")
        Assert.Equal({"DE", "FR"}, Keys())
        Assert.Equal({"DE [DE]", "France [FR]"}, Nodes(mForm.mSelectionView))
    End Sub

    <Fact>
    Public Sub OffsetIsOfferedForOneVariableEntry()
        Open("DE")
        ShowVariables()
        ' With the variables tool shown, adding puts its current entry, the single-value variable,
        ' next to DE. Only that variable entry is expected to enable the offset button.
        Run("OnAddToSelection", False)
        SelectEntry("DE")
        Assert.False(mForm.tbiSelOffset.Enabled)
        SelectEntry("ZCOUNTRY_SV")
        Assert.True(mForm.tbiSelOffset.Enabled)
    End Sub

    <Fact>
    Public Sub MoreAndLessKeepTheButtonsAndTheSelectionPaneInTheForm()
        Open("")
        ' Without pre-selections the form opens collapsed, with OK left of Cancel and the toggle
        ' inside the bottom panel.
        Assert.False(mForm.pnlAreaMiddleRight.Visible)
        Assert.InRange(mForm.btnOK.Left, 0, mForm.btnCancel.Left)
        Assert.InRange(mForm.btnToggleMoreLess.Right, 0, mForm.pnlAreaBottom.Width)
        ' Three toggles from collapsed end expanded. Each is followed by 0.3 s of pumping, using a
        ' condition that is never true as a timed wait.
        For Each lToggle As Integer In {1, 2, 3}
            Run("OnToggleMoreLess")
            WaitFor(Function() False, 0.3)
        Next
        Run("OnSplitterMove", 40)
        Application.DoEvents()
        Assert.True(mForm.pnlAreaMiddleRight.Visible)
        Assert.InRange(mForm.mSelectionView.Right, 0, mForm.pnlAreaMiddleRight.Width)
    End Sub

    <Fact>
    Public Sub HelpOpensOnlyWhenTheHostIsConnected()
        Open("")
        ' The help name must come from SELHelp. With no host connected, the help button is
        ' expected to return without error, which is the whole check.
        Assert.Equal(SELHelp.GetHelpForSelectorForm(), mForm.hlpSelDialogForm.HelpNamespace)
        Assert.False(com.sap.bi.et.Communication.CommunicationFactory.Connected)
        Run("btnHelp_Click", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub OkReturnsTheSelectionAndStoresItInTheHistory()
        Open("DE;FR")
        SelectEntry("FR")
        ' After FR is excluded, OK is expected to set the result and hand back both entries in
        ' order. It is also expected to write them to the history, which a separate metadata
        ' source then reads with FR first.
        Run("OnIncludeExclude", True)
        Run("OnDialogOK")
        Assert.Equal(DialogResult.OK, mForm.DialogResult)
        Assert.Equal({"I EQ DE", "E EQ FR"}, Entries(mDialog.Selections))
        Dim lSource As New SelGetMetaData(New SelRfcInterface)
        Dim lObject As ISelInfoObject = mForm.Controller.Context.SelectionObject
        lSource.LoadHistory(lObject, Nothing, True)
        Assert.Equal({"FR", "DE"}, {lSource.History(0).TechName, lSource.History(1).TechName})
        Assert.Equal(2, lSource.History.Count)
    End Sub

    <Fact>
    Public Sub HistoryRecordsTheSelectionItIsGiven()
        Open("DE;FR")
        Dim lObject As ISelInfoObject = mForm.Controller.Context.SelectionObject
        Dim lOther As New SelUISelection
        ' The history is given a selection holding only IT while the form holds DE and FR. IT
        ' coming first shows that UpdateHistory records the selection passed in.
        lOther.Add(SelUIUtil.ToSelectionItem(SELConvert.ToSelectedValues("IT", lObject, ";", False, False)(0), False, False))
        mForm.Controller.UpdateHistory(lOther)
        Dim lSource As New SelGetMetaData(New SelRfcInterface)
        lSource.LoadHistory(lObject, Nothing, True)
        Assert.Equal("IT", lSource.History(0).TechName)
    End Sub

    <Fact>
    Public Sub ShowSelectorAsksForAMissingContextFirst()
        Dim lDialog As New SelUIDialog
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, "0COUNTRY")
        Dim lAsked As Integer = 0
        ' Without value help the selector shows no dialog, so no modal window waits.
        lContext.SelectionObject.AllowValueHelp = False
        lContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.Multiple
        ' The handler supplies the context on request. It must run exactly once, and the dialog
        ' must keep that same context object.
        AddHandler lDialog.ContextNeeded, Sub(iSender As Object)
                                              lAsked += 1
                                              lDialog.SelectorContext = lContext
                                          End Sub
        Assert.False(lDialog.ShowSelector())
        Assert.Equal(1, lAsked)
        Assert.Same(lContext, lDialog.SelectorContext)
    End Sub

    <Fact>
    Public Sub FavouritesStartOnACompoundCharacteristicOpensAnotherTool()
        Open("")
        ' The characteristic is compound, uses no concatenated values and starts in favourites. A
        ' new controller is expected to leave out the favourites tool yet still choose a current
        ' tool, which the combo box shows once the form gets that controller.
        With CType(mForm.Controller.Context.SelectionObject, SelInfoObject)
            .IsCompoundCharacteristic = True
            .UseConcatenatedValue = False
            .StartMode = SELTStartMode.Favorites
        End With
        Dim lController As New SelUIDialogController(mForm.Controller.Context)
        Assert.Null(lController.Tools(SelUIToolType.Favorites))
        Assert.NotNull(lController.CurrentTool)
        mForm.Controller = lController
        Assert.Same(lController.CurrentTool, mForm.cmbTools.SelectedItem)
    End Sub

    <Fact>
    Public Sub OkWhileCollapsedTakesTheToolsChoice()
        Open("")
        ' The form is still collapsed and Enter is never pressed, so OK is expected to take the
        ' typed value from the tool as one included EQ value.
        CType(Member(mForm, "mToolSingleValues"), SelUICtrlToolSingleValues).edtDirectInput.Text = "CH"
        Run("OnDialogOK")
        Assert.Equal({"I EQ CH"}, Entries(mDialog.Selections))
    End Sub

    <Fact>
    Public Sub CancelReturnsNoSelection()
        Open("DE")
        ' Cancel is expected to leave Selections at Nothing even though DE was pre-selected, so
        ' callers must check for Nothing.
        Run("OnDialogCancel")
        Assert.Equal(DialogResult.Cancel, mForm.DialogResult)
        Assert.Null(mDialog.Selections)
    End Sub
#End Region

End Class
