Imports System.Linq
Imports System.Threading

''' <summary>
''' The single values and value ranges tools of the value dialog, driven as the dialog drives
''' them: the tool control with its controller on a context that SelUIDialog has loaded, or the
''' controller the tool's handlers call. Their personal data folder holds no files (the tools write
''' none), so the backend's own settings apply.
''' </summary>
Public Class ValueToolsTests
    Inherits PersonalDataTests

#Region "Helpers"
    ''' <summary>
    ''' A context on iName that takes several values, ranges and nodes and allows searches, with
    ''' pre-selections, loaded by SelUIDialog.
    ''' </summary>
    Private Shared Function DialogContext(ByVal iName As String, Optional ByVal iSelections As String = Nothing) As ISelContext
        ' Like the other test file's context, but with AllowRestrictions set. iSelections is split
        ' at ";" into the dialog's pre-selections before SelectorContext is assigned; with Nothing
        ' the dialog gets none. The range test that passes "<=FR" depends on this.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, iName)
        Dim lDialog As New SelUIDialog
        With lContext.SelectionObject
            .AllowRestrictions = True
            .ValueMultiplicity = SELTMultiplicity.Multiple
            .RangeMultiplicity = SELTMultiplicity.Multiple
            .HierMultiplicity = SELTMultiplicity.Multiple
        End With
        If iSelections IsNot Nothing Then
            lDialog.Selections = SELConvert.ToSelectedValues(iSelections, lContext.SelectionObject, ";", False, False)
        End If
        lDialog.SelectorContext = lContext
        Return lContext
    End Function

    ''' <summary>The single values tool as SelUIDialogForm adds it and sets its text type.</summary>
    Private Shared Function SingleValuesTool(ByVal iContext As ISelContext) As SelUICtrlToolSingleValues
        ' Reading Handle creates the control's native window without putting it on a form; the
        ' variable is not used otherwise.
        Dim lTool As New SelUICtrlToolSingleValues
        lTool.Controller = New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), iContext)
        Dim lHandle As IntPtr = lTool.Handle
        lTool.DisplayTextType = iContext.SelectionObject.TextType
        Return lTool
    End Function

    ''' <summary>The value ranges tool as SelUIDialogForm adds it, on a shown form.</summary>
    Private Shared Function RangeView(ByVal iContext As ISelContext, ByRef oTool As SelUICtrlToolRanges) As SelUICtrlRangeView
        ' Unlike the single values tool, the range tool sits on a shown form that fills with it.
        ' Callers close that form through FindForm in a Finally block. The cast assumes the range
        ' view is the first control of the view container.
        Dim lForm As New Form
        oTool = New SelUICtrlToolRanges
        oTool.Controller = New SelUIToolRangesController(New SelUITool(SelUIToolType.ValueRanges, ""), iContext)
        oTool.Dock = DockStyle.Fill
        lForm.Controls.Add(oTool)
        lForm.Show()
        Return CType(oTool.pnlViewContainer.Controls(0), SelUICtrlRangeView)
    End Function

    ''' <summary>Lets the UI thread run, as the dialog's message loop does, until iDone (10 s at most).</summary>
    Private Shared Function Until(ByVal iDone As Func(Of Boolean)) As Boolean
        ' Each pass pumps pending messages so UI-thread callbacks can run, then sleeps 10 ms. The
        ' last check of iDone is returned, so a timeout gives False and fails the calling
        ' Assert.True instead of hanging.
        Dim lEnd As Date = Date.Now.AddSeconds(10)
        While Not iDone() AndAlso Date.Now < lEnd
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return iDone()
    End Function

    ''' <summary>The keys of the rows in the tool's current (front) table.</summary>
    Private Shared Function ShownKeys(ByVal iTool As SelUICtrlToolSingleValues) As String()
        Dim lKeys As New List(Of String)
        ' Assumes the front view is a table view. Each ListViewItem's Tag holds its table row, and
        ' the keys come out in displayed order.
        For Each lItem As ListViewItem In CType(iTool.pnlViewContainer.Controls(0), SelUICtrlTableView).lvTableView.Items
            lKeys.Add(CType(lItem.Tag, ISelUITableRow).Value.Key)
        Next
        Return lKeys.ToArray()
    End Function

    ''' <summary>Calls a private method of a control, as its event handler does.</summary>
    Private Shared Sub CallHandler(ByVal iControl As Object, ByVal iMethod As String, ByVal ParamArray iArgs As Object())
        ' The lookup is by name among non-public instance methods. An unknown name makes GetMethod
        ' return Nothing, so Invoke fails, and an exception thrown by the handler arrives wrapped
        ' in a TargetInvocationException.
        iControl.GetType().GetMethod(iMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(iControl, iArgs)
    End Sub

    ''' <summary>Runs iAction, closing each message box it shows as its reader would; the boxes' captions.</summary>
    Private Shared Function MessageBoxes(ByVal iAction As Action) As List(Of String)
        Dim lCaptions As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread even while a modal box runs its own message
        ' loop, so every 50 ms it records and closes each open modal form. OpenForms is copied to
        ' an array first because Close changes the collection. Disposing the timer at the end of
        ' Using stops it, so boxes shown after iAction returns are not touched.
        Using lTimer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler lTimer.Tick, Sub()
                                        For Each lForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                            If lForm.Modal Then
                                                lCaptions.Add(lForm.Text)
                                                lForm.Close()
                                            End If
                                        Next
                                    End Sub
            lTimer.Start()
            iAction()
        End Using
        Return lCaptions
    End Function

    ''' <summary>Clicks the box's value help button; in the value dialog it opens, picks the row of iKey and OK.</summary>
    Private Shared Sub PickInValueHelp(ByVal iBox As SelUICtrlDDBox, ByVal iKey As String)
        ' Same timer technique as MessageBoxes, but aimed at visible modal value dialogs. Single()
        ' throws unless the middle-left area holds exactly one single values tool. Selecting the
        ' matching row before clicking OK makes that row the dialog's result.
        Using lTimer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler lTimer.Tick, Sub()
                                        For Each lDialog As SelUIDialogForm In Application.OpenForms.OfType(Of SelUIDialogForm)().Where(Function(iForm) iForm.Modal AndAlso iForm.Visible).ToArray()
                                            For Each lItem As ListViewItem In CType(lDialog.pnlAreaMiddleLeft.Controls.OfType(Of SelUICtrlToolSingleValues)().Single().pnlViewContainer.Controls(0), SelUICtrlTableView).lvTableView.Items
                                                If CType(lItem.Tag, ISelUITableRow).Value.Key = iKey Then
                                                    lItem.Selected = True
                                                    lDialog.btnOK.PerformClick()
                                                End If
                                            Next
                                        Next
                                    End Sub
            lTimer.Start()
            iBox.cmdValueHelp.PerformClick()
        End Using
    End Sub

    ''' <summary>
    ''' Flat lists are skipped, so only a real hierarchy with this name and key date (a yyyymmdd
    ''' string) is returned, or Nothing.
    ''' </summary>
    Private Shared Function Hierarchy(ByVal iController As SelUIToolSingleValuesController, ByVal iName As String, ByVal iDateTo As String) As SelUIHierarchy
        For Each lHierarchy As SelUIHierarchy In iController.Hierarchies
            If Not lHierarchy.IsFlatList() AndAlso lHierarchy.Name = iName AndAlso lHierarchy.FullHierarchy.DateTo = iDateTo Then Return lHierarchy
        Next
        Return Nothing
    End Function

    ''' <summary>The node of the hierarchy as the nested value dialog returns it.</summary>
    Private Shared Function NodeSelection(ByVal iContext As ISelContext, ByVal iHierarchy As ISelHierarchy, ByVal iNode As String) As ISelFullSelectedValues
        ' LoadHierNodes fills HierNodeValues, and each node with tech name iNode is converted as
        ' the nested dialog would return it. With no match, the collection stays empty.
        Dim lSelections As New SelSelectedValues("dummy")
        iContext.ValueSource.LoadHierNodes(iContext.SelectionObject, iHierarchy, Nothing, False, True)
        For lIndex As Integer = 0 To iContext.ValueSource.HierNodeValues.Count - 1
            Dim lNode As ISelHierNodeValue = iContext.ValueSource.HierNodeValues(lIndex)
            If lNode.TechName = iNode Then lSelections.Add(SELConvert.ToSelectedValue(lNode, iHierarchy, iContext.SelectionObject))
        Next
        Return lSelections
    End Function

    Private Shared Function Values(ByVal iContext As ISelContext, ByVal iText As String) As ISelFullSelectedValues
        Dim lValid As ISelFullSelectedValues = Nothing
        ' Invalid input is discarded, so the result can hold fewer values than the text named.
        iContext.ValueSource.ValidateInputString(iText, iContext.SelectionObject, Nothing, lValid, Nothing, "")
        Return lValid
    End Function

    Private Shared Function Tags(ByVal iSelection As SelUISelection) As List(Of ISelFullSelectedValue)
        ' Each item's Tag must be an ISelFullSelectedValue; any other Tag throws an
        ' InvalidCastException.
        Dim lTags As New List(Of ISelFullSelectedValue)
        For Each lItem As ISelUISelectionItem In iSelection
            lTags.Add(CType(lItem.Tag, ISelFullSelectedValue))
        Next
        Return lTags
    End Function
#End Region

#Region "Single values"
    <Fact>
    Public Sub FlatListShowsTheValuesLoadedOnAWorkerThreadInKeyOrder()
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(DialogContext("0COUNTRY"))
        Dim lLoadThread As Thread = Nothing
        ' The handler records the thread that raised AllValuesLoaded. The later assert that it is
        ' not the test thread shows the load ran elsewhere while Until pumped messages here.
        AddHandler lTool.Controller.AllValuesLoaded, Sub(iRows As SelUITableRows) lLoadThread = Thread.CurrentThread

        lTool.UpdateData()

        Assert.True(Until(Function() ShownKeys(lTool).Length = 32))
        Assert.NotSame(Thread.CurrentThread, lLoadThread)
        ' The shown keys are cloned before sorting, so the display order is compared with an
        ' ordinal sorted copy and not with itself.
        Dim lSorted As String() = CType(ShownKeys(lTool).Clone(), String())
        Array.Sort(lSorted, StringComparer.Ordinal)
        Assert.Equal(lSorted, ShownKeys(lTool))
        ' In key order, row 1 follows AR. The assert reads the key of that row's second attribute
        ' value.
        Dim lAustria As ISelUITableRow = CType(CType(lTool.pnlViewContainer.Controls(0), SelUICtrlTableView).lvTableView.Items(1).Tag, ISelUITableRow)
        Assert.Equal("EU", lAustria.AttributeValues(1).Key)
    End Sub

    <Fact>
    Public Sub ColumnClicksSortTheTableAndKeyASelectsAll()
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(DialogContext("0COUNTRY"))
        lTool.UpdateData()
        Assert.True(Until(Function() ShownKeys(lTool).Length = 32))
        Dim lTable As SelUICtrlTableView = CType(lTool.pnlViewContainer.Controls(0), SelUICtrlTableView)

        ' As the asserts show, the first click on column 0 sorts ascending (AR first) and the
        ' second reverses it (US first). Control+A then selects all 32 rows.
        CallHandler(lTable, "lvTableView_ColumnClick", lTable.lvTableView, New ColumnClickEventArgs(0))
        Assert.Equal("AR", ShownKeys(lTool)(0))
        CallHandler(lTable, "lvTableView_ColumnClick", lTable.lvTableView, New ColumnClickEventArgs(0))
        Assert.Equal("US", ShownKeys(lTool)(0))
        CallHandler(lTable, "lvTableView_KeyDown", lTable.lvTableView, New KeyEventArgs(Keys.Control Or Keys.A))
        Assert.Equal(32, lTable.SelectedRows.Count)
    End Sub

    <Fact>
    Public Sub HierarchyShowsItsTopNodesAndReadsChildrenWhenANodeIsFirstOpened()
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), DialogContext("0COUNTRY"))
        Dim lLoads As New List(Of Object())
        ' The event can be raised off the test thread while Until reads Count here, so additions
        ' are locked.
        AddHandler lController.HierarchyNodesLoaded, Sub(iNodes As SelUITreeNodes, iChildren As Boolean, iParent As String)
                                                         SyncLock lLoads
                                                             lLoads.Add(New Object() {iNodes, iChildren, iParent})
                                                         End SyncLock
                                                     End Sub

        ' Setting CurrentHierarchy starts the first load by itself: four top nodes, with EUROPE at
        ' index 1.
        lController.CurrentHierarchy = Hierarchy(lController, "REGIONS", "99991231")
        Assert.True(Until(Function() lLoads.Count = 1))
        Dim lTop As SelUITreeNodes = CType(lLoads(0)(0), SelUITreeNodes)
        Assert.Equal(4, lTop.Count)
        Assert.Equal("EUROPE", lTop(1).Value.Key)

        ' ReadChildNodes causes a second load that is flagged as children (True) and carries the
        ' opened node's NodeID as the parent.
        lController.ReadChildNodes(CType(lTop(1), SelUITreeNode))
        Assert.True(Until(Function() lLoads.Count = 2))
        Assert.True(CBool(lLoads(1)(1)))
        Assert.Equal(lTop(1).NodeID, lLoads(1)(2))
        Assert.Equal("EU_NORTH", CType(lLoads(1)(0), SelUITreeNodes)(1).Value.Key)
    End Sub

    <Fact>
    Public Sub DisplayModeChangeKeepsTheTextOfNodesStillLoading()
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(DialogContext("0COUNTRY"))
        lTool.Controller.CurrentHierarchy = Hierarchy(lTool.Controller, "REGIONS", "99991231")
        Dim lTree As SelUICtrlTreeView = CType(lTool.pnlViewContainer.Controls(0), SelUICtrlTreeView)
        Assert.True(Until(Function() lTree.mValueTree.Nodes.Count = 4))

        ' Node 1's only child is still the loading placeholder. Switching to key and text must
        ' rewrite the node as "[key] text" while leaving the placeholder's text as it is.
        lTool.DisplayMode = SelUIDisplayMode.KeyText

        Assert.Equal("[AMERICAS] Americas", lTree.mValueTree.Nodes(1).Text)
        Assert.Equal(SELTexts.LoadingValues, lTree.mValueTree.Nodes(1).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub SearchShowsTheValuesWhoseTextMatchesThePattern()
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(DialogContext("0COUNTRY"))
        ' Turning the search on loads the full list first, so the wait for 32 rows keeps that load
        ' from overwriting the search result.
        lTool.Controller.SearchIsActive = True
        Assert.True(Until(Function() ShownKeys(lTool).Length = 32))

        lTool.mValueHelp1.edtValueString.Text = "*land*"
        ' The pattern sits in the first value help's text box, and the private handler runs as the
        ' search button would run it. Six keys match.
        CallHandler(lTool, "OnSearchInitiated")

        Assert.True(Until(Function() ShownKeys(lTool).Length = 6))
        Assert.Equal(New String() {"CH", "FI", "IE", "NL", "NZ", "PL"}, ShownKeys(lTool))
    End Sub

    <Fact>
    Public Sub SearchRefusesAnOperatorTheAttributeDoesNotAllow()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        ' Only Equal is allowed for the key format. The range "AR - FR" in the second value help
        ' needs another operator, so the search shows an Error box. The 300 ms pause gives any
        ' stray load time to land before the table is checked for its unchanged 32 rows.
        CType(lContext.SelectionObject, SelAttribute).SetAllowedOperators(SELTPresFormat.SELTPresFormatKey, New SelAllowedOperators With {.Equal = True})
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(lContext)
        lTool.Controller.SearchIsActive = True
        Assert.True(Until(Function() ShownKeys(lTool).Length = 32))

        lTool.mValueHelp2.Selections = SELConvert.ToSelectedValues("AR - FR", lContext.SelectionObject, ";", False, False)

        Assert.Equal(New String() {"Error"}, MessageBoxes(Sub() CallHandler(lTool, "OnSearchInitiated")).ToArray())
        Thread.Sleep(300)
        Assert.Equal(32, ShownKeys(lTool).Length)
    End Sub

    <Fact>
    Public Sub HierarchySearchStaysBelowTheChosenParentNode()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(lContext)
        Dim lRegions As SelUIHierarchy = Hierarchy(lTool.Controller, "REGIONS", "99991231")
        lTool.Controller.CurrentHierarchy = lRegions
        lTool.Controller.SearchIsActive = True
        Assert.True(Until(Function() ShownKeys(lTool).Length > 6))

        ' The second of the three search slots holds the EUROPE node as the parent, so the same
        ' "*land*" pattern now yields five keys instead of six, and NZ is left out.
        lTool.Controller.CurrentSearchSelections = New ISelFullSelectedValues() {Nothing, NodeSelection(lContext, lRegions.FullHierarchy, "EUROPE"), Nothing}
        lTool.mValueHelp1.edtValueString.Text = "*land*"
        CallHandler(lTool, "OnSearchInitiated")

        Assert.True(Until(Function() ShownKeys(lTool).Length = 5))
        Assert.DoesNotContain("NZ", ShownKeys(lTool))
    End Sub

    <Fact>
    Public Sub DirectInputAddsTheKnownKeysAndReportsAnUnknownOne()
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), DialogContext("0COUNTRY"))
        Dim lErrors As ISelFullSelectedValues = New SelSelectedValues("dummy")
        Dim lSelection As SelUISelection = Nothing

        ' DE and FR are valid and XX is unknown: one Error box appears, the known keys are
        ' returned in input order, and XX is added to lErrors.
        Dim lBoxes As List(Of String) = MessageBoxes(Sub() lSelection = lController.GetSelectionFromDirectInput("DE;FR;XX", lErrors))

        Assert.Equal(New String() {"Error"}, lBoxes.ToArray())
        Assert.Equal(New String() {"DE", "FR"}, Tags(lSelection).ConvertAll(Function(iValue) iValue.ValueLowExt).ToArray())
        Assert.Equal("XX", lErrors(0).ValueLowExt)
    End Sub

    <Fact>
    Public Sub DirectInputOfOnlyASeparatorOnASingleValueFieldGivesNoValue()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        ' With single-value multiplicity, a lone separator gives an empty selection and no error
        ' entries.
        lContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.Single
        Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(lContext)
        lTool.edtDirectInput.Text = ";"

        Dim lErrors As ISelFullSelectedValues = New SelSelectedValues("dummy")
        Dim lSelection As SelUISelection = lTool.GetCurrentSelection(lErrors)

        Assert.Empty(Tags(lSelection))
        Assert.Equal(0, lErrors.Count)
    End Sub

    ''' <summary>A host's value source that validates nothing itself.</summary>
    Private Class NoValidationsSource
        Inherits SelGetMetaData
        Implements ISelGetMetaData

        Public Sub New()
            MyBase.New(New SelRfcInterface)
        End Sub

        ''' <summary>
        ''' Shadows with Implements re-maps the interface property, so callers using ISelGetMetaData
        ''' see NotSupported while calls through the base type still reach the base property.
        ''' </summary>
        Public Shadows ReadOnly Property SupportsValidations() As SELTSupport Implements ISelGetMetaData.SupportsValidations
            Get
                Return SELTSupport.NotSupported
            End Get
        End Property
    End Class

    <Fact>
    Public Sub DirectInputOnASourceWithoutValidationsKeepsTheToolsSource()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        Dim lSource As New NoValidationsSource
        lContext.ValueSource = lSource
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), lContext)

        Dim lSelection As SelUISelection = lController.GetSelectionFromDirectInput("DE", New SelSelectedValues("dummy"))

        Assert.Equal("DE", Tags(lSelection).Single().ValueLowExt)
        ' The assert checks that the context still holds this very source object after the direct
        ' input.
        Assert.Same(lSource, lController.Context.ValueSource)
    End Sub

    ''' <summary>A host's value source whose backend fails on reading values.</summary>
    Private Class FailingSource
        Inherits SelGetMetaData

        Public Sub New()
            MyBase.New(New SelRfcInterface)
        End Sub

        ''' <summary>
        ''' Every read of value rows throws, whatever the object name or authorisation flag.
        ''' </summary>
        Protected Overrides Function ReadValueRows(ByVal iInfoObjectName As String, ByVal iOnlyAuthorized As Boolean) As List(Of SelRfcValue)
            Throw New InvalidOperationException("The backend is not reachable.")
        End Function
    End Class

    <Fact>
    Public Sub BackendErrorWhileReadingValuesIsShownAndEndsTheOperation()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        lContext.ValueSource = New FailingSource
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), lContext)
        Dim lFinished As Boolean = False
        AddHandler lController.ThreadOperationFinished, Sub() lFinished = True

        ' Until runs inside the action, so the timer that closes message boxes is still alive
        ' while the worker fails and reports the error.
        Dim lBoxes As List(Of String) = MessageBoxes(Sub()
                                                         lController.UpdateData()
                                                         Until(Function() lFinished)
                                                     End Sub)

        Assert.True(lFinished)
        Assert.Equal(New String() {"Error"}, lBoxes.ToArray())
    End Sub

    <Fact>
    Public Sub OnlyAuthorizedValuesReadsTheValuesAgain()
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), DialogContext("0COUNTRY"))
        Dim lRows As SelUITableRows = Nothing
        AddHandler lController.AllValuesLoaded, Sub(iRows As SelUITableRows) lRows = iRows
        lController.UpdateData()
        Assert.True(Until(Function() lRows IsNot Nothing AndAlso lRows.Count = 32))

        ' Setting OnlyAuthorizedValues alone does not reload; the second UpdateData reads again,
        ' and the handler replaces lRows with the 30 authorised rows.
        lController.OnlyAuthorizedValues = True
        lController.UpdateData()

        Assert.True(Until(Function() lRows.Count = 30))
    End Sub

    <Fact>
    Public Sub VariableHierarchyOfAKnownHierarchyBecomesTheCurrentOne()
        Dim lController As New SelUIToolSingleValuesController(New SelUITool(SelUIToolType.SingleValues, ""), DialogContext("0COUNTRY"))
        lController.VariableHierarchyActive = True
        ' As SelUIHierarchySelector returns name, version and key date.
        Dim lChosen As New SelSelectedValue With {.HierNameFlag = SELTLowHighFlag.Single, .HierName = "SALES_AREAS",
                                                  .HierVersionFlag = SELTLowHighFlag.Single, .HierVersion = "000",
                                                  .HierDateToFlag = SELTLowHighFlag.Single, .HierDateTo = "20231231"}

        Dim lMatches As New List(Of SelUIHierarchy)
        For Each lHierarchy As SelUIHierarchy In lController.Hierarchies
            ' Name, version and key date are each flagged Single, so only the hierarchy with the
            ' same name and key date matches. Hierarchies with the same name but another date do
            ' not.
            If lController.IsVarHierSameAsActiveHier(lChosen, lHierarchy) Then lMatches.Add(lHierarchy)
        Next

        Assert.Single(lMatches)
        Assert.Same(Hierarchy(lController, "SALES_AREAS", "20231231"), lMatches(0))
    End Sub

    <Fact>
    Public Sub CalendarDayJoinsTheSelectionAsThatDate()
        Dim lConnection As com.sap.bi.et.Communication.ServerConnection = com.sap.bi.et.Communication.CommunicationFactory.SAPConnection
        ' The shared connection is swapped for one with a month-first date format and restored in
        ' Finally, so other tests keep their own. The assert shows that the picked day comes back
        ' as the internal yyyymmdd string whatever the display format.
        com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = New com.sap.bi.et.Communication.ServerConnection("MM/dd/yyyy", Nothing)
        Try
            Dim lTool As SelUICtrlToolSingleValues = SingleValuesTool(DialogContext("0CALDAY"))
            Dim lCalendar As SelUICtrlCalendarView = CType(lTool.pnlViewContainer.Controls(0), SelUICtrlCalendarView)
            lCalendar.pDateTimePicker.Value = New Date(2026, 12, 22)

            Dim lSelection As SelUISelection = lTool.GetCurrentSelection(New SelSelectedValues("dummy"))

            Assert.Equal("20261222", Tags(lSelection).Single().ValueLowInt)
        Finally
            com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = lConnection
        End Try
    End Sub
#End Region

#Region "Value ranges"
    <Fact>
    Public Sub RangeOperatorsOfferContainsPatternWhereAllowedAndTheHighBoxOnlyForBetween()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        ' Allowing contains patterns appends CP after the comparison operators. BT comes first,
        ' which is why the high box starts visible.
        lContext.AllowContainsPattern = True
        Dim lTool As SelUICtrlToolRanges = Nothing
        Dim lView As SelUICtrlRangeView = RangeView(lContext, lTool)
        Try
            Dim lOperators As New List(Of SELTOperatorType)
            For Each lOperator As SelUIOperator In lView.cmbOperators.Items
                lOperators.Add(lOperator.OperatorType)
            Next
            Assert.Equal(New SELTOperatorType() {SELTOperatorType.BT, SELTOperatorType.LE, SELTOperatorType.GE, SELTOperatorType.LT, SELTOperatorType.GT, SELTOperatorType.CP}, lOperators.ToArray())
            Assert.True(lView.pCtrlHighValSelector.Visible)

            ' Index 3 is LT, a one-bound operator, so the high box hides. View and controller
            ' share the same operator object.
            lView.cmbOperators.SelectedIndex = 3

            Assert.False(lView.pCtrlHighValSelector.Visible)
            Assert.Same(lView.CurrentOperator, lTool.Controller.CurrentOperator)
        Finally
            lTool.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub RangeBoxReadsATypedKeyAndShowsTheValuePickedInItsValueHelp()
        Dim lTool As SelUICtrlToolRanges = Nothing
        Dim lView As SelUICtrlRangeView = RangeView(DialogContext("0COUNTRY"), lTool)
        Try
            ' With a key-only display, typing the lower-case "fr" is resolved to France. Picking
            ' BE in the value help then rewrites both the box text and the selection.
            lView.pCtrlLowValSelector.ChangeDisplayFormat(SELTPresentation.KeyOnly)
            lView.pCtrlLowValSelector.cbxValueHelp.Text = "fr"

            Assert.Equal("France", lView.LowValueSelections(0).ValueLowText)

            PickInValueHelp(lView.pCtrlLowValSelector, "BE")
            Assert.Equal("BE", lView.pCtrlLowValSelector.cbxValueHelp.Text)
            Assert.Equal("Belgium", lView.LowValueSelections(0).ValueLowText)
        Finally
            lTool.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub IntervalGivenTheWrongWayRoundIsAddedLowToHigh()
        Dim lContext As ISelContext = DialogContext("0COUNTRY")
        Dim lController As New SelUIToolRangesController(New SelUITool(SelUIToolType.ValueRanges, ""), lContext)

        ' FR is given as the low bound and BE as the high one. The interval is stored swapped, so
        ' its low value sorts first.
        Dim lInterval As ISelFullSelectedValue = Tags(lController.GetSelectionFromIntervals(Values(lContext, "FR"), Values(lContext, "BE"))).Single()

        Assert.Equal("BT", lInterval.ValueOperator)
        Assert.Equal("BE", lInterval.ValueLowExt)
        Assert.Equal("FR", lInterval.ValueHighExt)
    End Sub

    <Fact>
    Public Sub ExistingComparisonFillsTheRangeBoxesAndItsOperator()
        Dim lTool As SelUICtrlToolRanges = Nothing
        ' The "<=FR" pre-selection fills the operator LE and the low box, and GetCurrentSelection
        ' reads them back as one value.
        Dim lView As SelUICtrlRangeView = RangeView(DialogContext("0COUNTRY", "<=FR"), lTool)
        Try
            Dim lSelection As ISelFullSelectedValue = Tags(lTool.GetCurrentSelection(New SelSelectedValues("dummy"))).Single()

            Assert.Equal("LE", lSelection.ValueOperator)
            Assert.Equal("France", lSelection.ValueLowText)
        Finally
            lTool.FindForm().Close()
        End Try
    End Sub
#End Region

End Class
