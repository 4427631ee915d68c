''' <summary>
''' The variables tool and the favourites and history tools, called as the dialog joins them. The
''' user's personal file goes to a temporary folder; variables are created on 0CURRENCY, which
''' has none in the sample data, and deleted again. They run apart from the other tests, whose
''' forms share the image list and the personal data folder with them.
''' </summary>
Public Class PersonalAndVariablesTests
    Inherits PersonalDataTests


#Region "Helpers"
    ''' <summary>A context as the example host sets it, loaded as SelUIDialog loads a new one.</summary>
    Private Shared Function HostContext(ByVal iInfoObject As String, ByVal iVariableType As SELTVariableType) As ISelContext
        ' Starts from the factory's default context for the dialog caller on the given
        ' characteristic; the settings below then switch on every tool the tests call, including
        ' variable maintenance, which the variables toolbar needs to create, edit and delete.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, iInfoObject)
        With lContext.SelectionObject
            .ValueMultiplicity = SELTMultiplicity.Multiple
            .RangeMultiplicity = SELTMultiplicity.Multiple
            .HierMultiplicity = SELTMultiplicity.Multiple
            .AllowFavourites = True
            .AllowHistory = True
            .AllowVariables = True
            .AllowVariableMaintenance = True
            .VariableType = iVariableType
            ' The editor stub maps an empty text to "Test markets" and any other text to that text
            ' plus " (edited)", so a create followed by an edit lists "Test markets" and then
            ' "Test markets (edited)", which ToolbarCreatesEditsAndDeletesAVariable checks.
            .VariableEditor = New SelectorExample.SelVariableEditor(Function(iText As String) If(iText = "", "Test markets", iText & " (edited)"))
        End With
        ' The dialog is not kept; only the effect of its SelectorContext setter on lContext
        ' matters, so the context is returned in the state the dialog leaves it.
        Dim lDialog As New SelUIDialog
        lDialog.SelectorContext = lContext
        Return lContext
    End Function

    ''' <summary>The variables tool as SelUIDialogForm.AddTools makes it, with its handle.</summary>
    Private Shared Function VariablesTool(ByVal iContext As ISelContext) As SelUICtrlToolVariables
        Dim lTool As New SelUICtrlToolVariables
        ' Reading Handle creates the control's window before the controller is attached; lHandle
        ' itself is never used.
        Dim lHandle As IntPtr = lTool.Handle
        ' Assigning the controller links the control to a fresh Variables tool descriptor on the
        ' given context.
        lTool.Controller = New SelUIToolVariablesController(New SelUITool(SelUIToolType.Variables, "Variables"), iContext)
        Return lTool
    End Function

    ''' <summary>
    ''' Runs iAction and pumps this thread's messages (the tools invoke back to it) until the
    ''' controller has loaded variables; their technical names and long texts.
    ''' </summary>
    Private Shared Function LoadedVariables(ByVal iController As SelUIToolVariablesController, ByVal iAction As Action) As String()
        Dim lRows As SelUITableRows = Nothing
        ' The handler only records the rows, and the loop below polls lRows, so the first
        ' VariablesLoaded raised after iAction starts ends the wait.
        Dim lHandler As SelUIToolVariablesController.VariablesLoadedEventHandler = Sub(iRows As SelUITableRows) lRows = iRows
        ' The handler is added before iAction runs, so a load that completes inside iAction is
        ' still caught.
        AddHandler iController.VariablesLoaded, lHandler
        iAction()
        ' The wait is capped at 20 seconds; if no load arrives, lRows stays Nothing and the loop
        ' over lRows.Count below throws, failing the test.
        Dim lEnd As Date = Date.Now.AddSeconds(20)
        Do While lRows Is Nothing AndAlso Date.Now < lEnd
            ' DoEvents runs the messages queued for this thread, where the loaded event is
            ' delivered; sleeping alone would never let it in.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Later loads on the same controller then no longer write into this call's lRows.
        RemoveHandler iController.VariablesLoaded, lHandler
        Dim lNames As New List(Of String)
        ' The table rows are indexed from 1, so the loop runs from 1 to Count.
        For lIndex As Integer = 1 To lRows.Count
            ' Each row's Tag holds the variable it shows; for example, ZCOUNTRY_SV with its long
            ' text gives "ZCOUNTRY_SV Country (single value)".
            Dim lVariable As ISelVariable = CType(lRows(lIndex).Tag, ISelVariable)
            lNames.Add(lVariable.TechName & " " & lVariable.LongText)
        Next
        Return lNames.ToArray()
    End Function

    ''' <summary>The rows of the variables iNames that the controller lists now.</summary>
    Private Shared Function VariableRows(ByVal iController As SelUIToolVariablesController, ByVal ParamArray iNames As String()) As SelUITableRows
        Dim lRows As New SelUITableRows
        ' This handler is added before the one that LoadedVariables adds, so both see the same
        ' load, and this one keeps only rows whose technical name is in iNames; an unknown name
        ' gives an empty result.
        Dim lHandler As SelUIToolVariablesController.VariablesLoadedEventHandler =
            Sub(iLoaded As SelUITableRows)
                For lIndex As Integer = 1 To iLoaded.Count
                    If Array.IndexOf(iNames, CType(iLoaded(lIndex).Tag, ISelVariable).TechName) >= 0 Then lRows.Add(iLoaded(lIndex))
                Next
            End Sub
        AddHandler iController.VariablesLoaded, lHandler
        ' UpdateData triggers a fresh load, and LoadedVariables returns only after it has seen
        ' that load, so lRows is filled by then.
        LoadedVariables(iController, AddressOf iController.UpdateData)
        RemoveHandler iController.VariablesLoaded, lHandler
        Return lRows
    End Function

    ''' <summary>Clicks the toolbar item at iIndex as the user does.</summary>
    Private Shared Sub Click(ByVal iToolbar As ToolStrip, ByVal iIndex As Integer)
        ' In ToolbarCreatesEditsAndDeletesAVariable, judged by the rows loaded after each click,
        ' index 0 adds a variable, 1 edits it and 2 deletes it.
        iToolbar.Items(iIndex).PerformClick()
    End Sub

    ''' <summary>Selects the table row of the variable iName, as a click does.</summary>
    Private Shared Sub SelectRow(ByVal iTool As SelUICtrlToolVariables, ByVal iName As String)
        ' The view container's first control is the table view, whose ListView items carry
        ' ISelUITableRow tags; each row's own Tag is the variable.
        Dim lList As ListView = CType(iTool.pnlViewContainer.Controls(0), SelUICtrlTableView).lvTableView
        For Each lItem As ListViewItem In lList.Items
            ' Every item is assigned, so only the rows named iName end up selected and any earlier
            ' selection is cleared.
            lItem.Selected = CType(CType(lItem.Tag, ISelUITableRow).Tag, ISelVariable).TechName = iName
        Next
        ' DoEvents lets the selection-change handling run before the next toolbar click reads the
        ' selection.
        Application.DoEvents()
    End Sub

    ''' <summary>A personal selection controller's tree nodes after one load.</summary>
    Private Shared Function LoadedNodes(ByVal iController As SelUIToolPersonalSelectionController) As SelUITreeNodes
        Dim lNodes As SelUITreeNodes = Nothing
        ' Either FavoritesLoaded or HistoryLoaded sets the event, so one helper serves both tool
        ' types; after 20 seconds WaitOne gives up and lNodes is returned as it stands, possibly
        ' Nothing.
        Dim lDone As New Threading.ManualResetEvent(False)
        AddHandler iController.FavoritesLoaded, Sub(iNodes As SelUITreeNodes)
                                                    lNodes = iNodes
                                                    lDone.Set()
                                                End Sub
        AddHandler iController.HistoryLoaded, Sub(iNodes As SelUITreeNodes)
                                                  lNodes = iNodes
                                                  lDone.Set()
                                              End Sub
        iController.UpdateData()
        lDone.WaitOne(20000)
        Return lNodes
    End Function

    Private Shared Function Keys(ByVal iNodes As SelUITreeNodes) As String
        ' Node keys are joined with ";", so DE and FR give "DE;FR" and no nodes give "", which the
        ' deletion tests compare against.
        Dim lKeys As New List(Of String)
        For Each lNode As SelUITreeNode In iNodes
            lKeys.Add(lNode.Value.Key)
        Next
        Return String.Join(";", lKeys)
    End Function

    ''' <summary>iText's values as the dialog's selection holds them, with their texts.</summary>
    Private Shared Function Selection(ByVal iContext As ISelContext, ByVal iText As String) As SelUISelection
        Dim lValid As ISelFullSelectedValues = Nothing
        Dim lInvalid As ISelFullSelectedValues = Nothing
        ' The input string is split into valid and invalid values, and only the valid ones are
        ' used; "DE;!FR" yields DE and FR, with FR excluded.
        iContext.ValueSource.ValidateInputString(iText, iContext.SelectionObject, Nothing, lValid, lInvalid, "")
        ' The values are converted into the UI selection form that the dialog controller takes.
        Return SelUIUtil.ConvertSelections(lValid, iContext.SelectionObject)
    End Function

    ''' <summary>
    ''' Saves DE and, excluded, FR as the new favourite "Core", as the dialog's save does; the favourites
    ''' tool's controller.
    ''' </summary>
    Private Shared Function CoreFavourites(ByVal iContext As ISelContext) As SelUIToolPersonalSelectionController
        Dim lResult As New SelUISaveSelectionResult
        ' The tree later reports "Core" as the key of the saved set, as
        ' ListsFavouritesAndHistoryAndOpensAValueSet checks.
        lResult.Value = New SelUIKeyTextValue("", "Core")
        ' A throw-away dialog controller performs the save; the favourites controller returned
        ' next is new and reads the saved set on its first load.
        Call New SelUIDialogController(iContext).SaveSelectionAsFavorite(Selection(iContext, "DE;!FR"), lResult)
        Return PersonalController(iContext, SelUIToolType.Favorites)
    End Function

    Private Shared Function PersonalController(ByVal iContext As ISelContext, ByVal iType As SelUIToolType) As SelUIToolPersonalSelectionController
        ' The tool's caption is the enum name, for example "History".
        Return New SelUIToolPersonalSelectionController(New SelUITool(iType, iType.ToString()), iContext)
    End Function
#End Region

#Region "Variables"
    <Fact>
    Public Sub TypeBoxOffersValueAndNodeVariablesAndListsTheChosenType()
        Dim lTool As SelUICtrlToolVariables = VariablesTool(HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeCharacteristicValues))

        ' With characteristic values as the variable type, the type box holds two entries: index 0
        ' lists the two value variables and index 1 the node variable.
        Assert.Equal(2, lTool.cmbVariableType.Items.Count)
        Assert.Equal(New String() {"ZCOUNTRY_SV Country (single value)", "ZCOUNTRY_MV Countries (several single values)"},
                     LoadedVariables(lTool.Controller, AddressOf lTool.UpdateData))
        ' Changing SelectedIndex alone triggers the next load; UpdateData is not called again.
        Assert.Equal(New String() {"ZCOUNTRY_NODE Region (hierarchy node)"},
                     LoadedVariables(lTool.Controller, Sub() lTool.cmbVariableType.SelectedIndex = 1))
    End Sub

    <Fact>
    Public Sub ToolbarCreatesEditsAndDeletesAVariable()
        Dim lTool As SelUICtrlToolVariables = VariablesTool(HostContext("0CURRENCY", SELTVariableType.SELTVariableTypeFlatHierarchies))
        ' The first load is empty, so the single row after the create click is the new variable,
        ' ZCURRENCY_1.
        Assert.Empty(LoadedVariables(lTool.Controller, AddressOf lTool.UpdateData))

        Assert.Equal(New String() {"ZCURRENCY_1 Test markets"}, LoadedVariables(lTool.Controller, Sub() Click(lTool.tbVariables, 0)))
        ' Edit and delete act on the selected row; the edit reloads the table, so the row is
        ' selected again before the delete.
        SelectRow(lTool, "ZCURRENCY_1")
        Assert.Equal(New String() {"ZCURRENCY_1 Test markets (edited)"}, LoadedVariables(lTool.Controller, Sub() Click(lTool.tbVariables, 1)))
        SelectRow(lTool, "ZCURRENCY_1")
        Assert.Empty(LoadedVariables(lTool.Controller, Sub() Click(lTool.tbVariables, 2)))
    End Sub

    <Fact>
    Public Sub NodeVariableTakesTheChosenVariableHierarchy()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeCharacteristicValues)
        ' No control is created here; the controller is used directly, and its events are still
        ' awaited through LoadedVariables's message pump.
        Dim lController As New SelUIToolVariablesController(New SelUITool(SelUIToolType.Variables, "Variables"), lContext)
        ' Name and version are both flagged as variables, as a variable hierarchy chosen in the
        ' hierarchy dialog is.
        Dim lChosen As New SelSelectedValue
        lChosen.HierNameFlag = SELTLowHighFlag.Variable
        lChosen.HierName = "ZCOUNTRY_HIER"
        lChosen.HierVersionFlag = SELTLowHighFlag.Variable
        lChosen.HierVersion = "ZHIER_VERS"

        LoadedVariables(lController, Sub() lController.CurrentVariableType = SELUIVariableType.HierNodeVariables)
        ' Before any hierarchy is chosen, the node variable's selection carries the hierarchy
        ' REGIONS.
        Assert.Equal("REGIONS", CType(lController.GetSelectionFromTableRows(VariableRows(lController, "ZCOUNTRY_NODE"))(0).Tag, ISelFullSelectedValue).HierName)
        ' Setting CurrentVarHierarchyValue changes what the next GetSelectionFromTableRows builds:
        ' the name, flag and version now come from lChosen.
        lController.CurrentVarHierarchyValue = lChosen
        Dim lValue As ISelFullSelectedValue = CType(lController.GetSelectionFromTableRows(VariableRows(lController, "ZCOUNTRY_NODE"))(0).Tag, ISelFullSelectedValue)

        Assert.Equal("ZCOUNTRY_HIER", lValue.HierName)
        Assert.Equal(SELTLowHighFlag.Variable, lValue.HierNameFlag)
        Assert.Equal("ZHIER_VERS", lValue.HierVersion)
    End Sub

    <Fact>
    Public Sub AddedVariableIsAVariableEntryOfTheResult()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lController As New SelUIToolVariablesController(New SelUITool(SelUIToolType.Variables, "Variables"), lContext)

        ' The chosen variable becomes a single entry whose low value is flagged Variable and whose
        ' external low value is the variable's name.
        Dim lResult As ISelFullSelectedValues = SelUIUtil.ConvertSelections(lController.GetSelectionFromTableRows(VariableRows(lController, "ZCOUNTRY_MV")))

        Assert.Equal(1, lResult.Count)
        Assert.Equal(SELTLowHighFlag.Variable, lResult(0).LowFlag)
        Assert.Equal("ZCOUNTRY_MV", lResult(0).ValueLowExt)
    End Sub
#End Region

#Region "Favourites and history"
    <Fact>
    Public Sub ListsFavouritesAndHistoryAndOpensAValueSet()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lFavourites As SelUIToolPersonalSelectionController = CoreFavourites(lContext)
        Dim lDialogController As New SelUIDialogController(lContext)
        ' Adding the excluded AR to the dialog's selection and then updating the history records
        ' AR, which the last assertion reads from the history tool.
        lDialogController.AddToSelection(Selection(lContext, "!AR"))
        lDialogController.UpdateHistory(lDialogController.Selection)
        Dim lDetails As SelUITreeNodes = Nothing
        ' Details arrive through an event that also passes the parent id; only the nodes are kept.
        AddHandler lFavourites.ValueSetDetailsLoaded, Sub(iNodes As SelUITreeNodes, iParentId As String) lDetails = iNodes

        ' One load yields the single favourite set; the collection is indexed from 1, so lSets(1)
        ' is that set.
        Dim lSets As SelUITreeNodes = LoadedNodes(lFavourites)
        ' The assertions read lDetails right after this call, with no wait in between.
        lFavourites.GetPersonalSelectionDetails(CType(lSets(1), SelUITreeNode))

        Assert.Equal("Core", Keys(lSets))
        ' The set node is not a leaf; its values come separately, through
        ' GetPersonalSelectionDetails.
        Assert.False(lSets(1).IsLeaf)
        ' The detail keys are DE and FR; FR's exclusion does not appear in its key.
        Assert.Equal("DE;FR", Keys(lDetails))
        Assert.Equal("AR", Keys(LoadedNodes(PersonalController(lContext, SelUIToolType.History))))
    End Sub

    <Fact>
    Public Sub DeletedFavouriteLeavesTheValueSourceTheListAndTheHistory()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lFavourites As SelUIToolPersonalSelectionController = CoreFavourites(lContext)
        Dim lChanged As Boolean = False
        AddHandler lFavourites.FavoritesViewChanged, Sub() lChanged = True
        ' The sets are loaded before deleting, so DeleteFavorite receives the nodes the tool
        ' actually shows.
        Dim lSets As SelUITreeNodes = LoadedNodes(lFavourites)
        SelUIUtil.InitAll()
        ' The favourites are also written to the history, so the test can check that the deletion
        ' reaches it.
        Call New SelUIDialogController(lContext).UpdateHistory(lContext.ValueSource.Favourites)

        lFavourites.DeleteFavorite(lSets)

        Assert.True(lChanged)
        ' ClearCache makes the next load read the stored favourites again instead of reusing the
        ' nodes loaded before the delete.
        lFavourites.ClearCache()
        Assert.Equal("", Keys(LoadedNodes(lFavourites)))
        ' Reading straight from the value source confirms the deletion reached the stored
        ' favourites, not just the controller's view.
        lContext.ValueSource.LoadFavourites(lContext.SelectionObject, Nothing, "U")
        Assert.Equal(0, lContext.ValueSource.Favourites.Count)
        ' Saving a new Core after the deletion leaves the history empty, so the deleted entry does
        ' not return with a favourite of the same name.
        CoreFavourites(lContext)
        Assert.Equal("", Keys(LoadedNodes(PersonalController(lContext, SelUIToolType.History))))
    End Sub

    <Fact>
    Public Sub FavouriteValuesJoinTheSelectionAsFullValues()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lFavourites As SelUIToolPersonalSelectionController = CoreFavourites(lContext)
        ' The handler below appends each detail node to this same collection, so lChosen ends up
        ' holding the set at index 1 followed by its values.
        Dim lChosen As SelUITreeNodes = LoadedNodes(lFavourites)
        AddHandler lFavourites.ValueSetDetailsLoaded, Sub(iNodes As SelUITreeNodes, iParentId As String)
                                                          For Each lNode As SelUITreeNode In iNodes
                                                              lChosen.Add(lNode)
                                                          Next
                                                      End Sub
        lFavourites.GetPersonalSelectionDetails(CType(lChosen(1), SelUITreeNode))

        ' Both the set node and its value nodes are passed; the result still has two values, DE
        ' and FR.
        Dim lResult As ISelFullSelectedValues = SelUIUtil.ConvertSelections(lFavourites.GetSelectionFromTreeNodes(lChosen))

        Assert.Equal(2, lResult.Count)
        Assert.Equal("DE", lResult(0).ValueLowExt)
        Assert.Equal("France", lResult(1).ValueLowText)
        ' FR keeps its exclusion, shown as sign "E", and its text comes from the master data.
        Assert.Equal("E", lResult(1).ValueSign)
        ' Taking a set's values into the selection records the set's key in UsedValueSets.
        Assert.True(lFavourites.UsedValueSets.Contains(CType(CType(lChosen(1).Tag, SelUISelectionItem).Tag, ISelPersonalValue).Key))
    End Sub

    <Fact>
    Public Sub EmptyHistoryOnFirstOpeningHandsOverToSingleValues()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lTool As New SelUICtrlToolPersonalSelection
        ' The handle exists before UpdateData here;
        ' EmptyHistoryReportedBeforeTheHandleExistsHandsOverOnceItDoes covers the opposite order.
        Dim lHandle As IntPtr = lTool.Handle
        lTool.Controller = PersonalController(lContext, SelUIToolType.History)
        ' lNext starts at History, so the assertion fails if no handover happens.
        Dim lNext As SelUIToolType = SelUIToolType.History
        Dim lHandedOver As Boolean = False
        AddHandler lTool.ChangeToNextTool, Sub(iType As SelUIToolType)
                                               lNext = iType
                                               lHandedOver = True
                                           End Sub

        ' The handover is awaited by pumping messages for up to 20 seconds, in the same way as
        ' LoadedVariables.
        lTool.UpdateData()
        Dim lEnd As Date = Date.Now.AddSeconds(20)
        Do While Not lHandedOver AndAlso Date.Now < lEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop

        Assert.Equal(SelUIToolType.SingleValues, lNext)
    End Sub

    <Fact>
    Public Sub EmptyHistoryReportedBeforeTheHandleExistsHandsOverOnceItDoes()
        Dim lContext As ISelContext = HostContext("0CALDAY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        Dim lTool As New SelUICtrlToolPersonalSelection
        lTool.Controller = PersonalController(lContext, SelUIToolType.History)
        Dim lNext As SelUIToolType = SelUIToolType.History
        AddHandler lTool.ChangeToNextTool, Sub(iType As SelUIToolType) lNext = iType

        ' A date characteristic's history is read on this thread, before the tool has a handle.
        lTool.UpdateData()
        ' The handle is created only after the empty history has been reported; a single DoEvents
        ' then lets the held-back handover reach the handler.
        Dim lHandle As IntPtr = lTool.Handle
        Application.DoEvents()

        Assert.Equal(SelUIToolType.SingleValues, lNext)
    End Sub

    <Fact>
    Public Sub DeletedHistoryEntryLeavesTheHierarchyHistory()
        Dim lContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        ' The favourites are loaded once, and then written to the history through the first
        ' context.
        LoadedNodes(CoreFavourites(lContext))
        Call New SelUIDialogController(lContext).UpdateHistory(lContext.ValueSource.Favourites)
        ' A second context on the same characteristic has REGIONS version 000 active, so its
        ' history tool reads the hierarchy history.
        Dim lHierContext As ISelContext = HostContext("0COUNTRY", SELTVariableType.SELTVariableTypeFlatHierarchies)
        lHierContext.SelectionObject.IsHierarchyActive = True
        lHierContext.SelectionObject.ActiveHierarchy = New SelHierarchy("REGIONS", "000")
        Dim lHistory As SelUIToolPersonalSelectionController = PersonalController(lHierContext, SelUIToolType.History)
        Dim lChanged As Boolean = False
        AddHandler lHistory.HistoryViewChanged, Sub() lChanged = True
        Dim lEntries As SelUITreeNodes = LoadedNodes(lHistory)
        ' The hierarchy history lists the Core entry that was written through the first context.
        Assert.Equal("Core", Keys(lEntries))

        lHistory.DeleteHistory(lEntries)

        Assert.True(lChanged)
        ' Deleting the entries empties the value source's HierHistory and raises
        ' HistoryViewChanged.
        Assert.Equal(0, lHierContext.ValueSource.HierHistory.Count)
    End Sub
#End Region

End Class
