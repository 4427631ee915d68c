' Drives a single-value selection tool from one ISelContext. CreateFromContext builds the view,
' the hierarchy list and the search attributes. After that, property setters go through the
' Change* methods, which store the new state, raise an event and call UpdateDataIfNeeded. The read
' hooks then turn that state into data: GetDataReadParamsForCurrentState says what to read,
' GetData loads it from a value source into a SelUICacheEntry, and NotifyUIWithDataIfNeeded raises
' the matching Loaded event. Child nodes of a tree are read on a separate thread through
' FetchData. The GetSelectionFrom* methods turn rows, nodes, dates or typed input back into a
' SelUISelection.
Imports System.Threading
Imports com.sap.bi.et.selector.api

Imports System.Globalization
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' The search state lives in three parallel arrays that share one slot index from 0 to 2:
''' attribute, context and selections. With a flat list, all three slots are attribute slots. With a
''' hierarchy, ChangeSearchConditions reads slot 0 as the search text, slot 1 as the parent node and
''' slot 2 as the maximum search level.
''' </summary>
Friend Class SelUIToolSingleValuesController
    Inherits SelUIToolControllerBase

    ''' <summary>
    ''' Only forwards to the base. The fields are filled by CreateFromContext, so properties such as
    ''' CurrentHierarchy stay Nothing until that has run.
    ''' </summary>
    Public Sub New(ByVal pTool As SelUITool, ByVal pContext As api.ISelContext)
        MyBase.New(pTool, pContext)
    End Sub

#Region "Events"
    Public Event CurrentHierarchyChanged()
    Public Event CurrentDateChanged()
    Public Event AllValuesLoaded(ByVal pValues As SelUITableRows)
    Public Event FoundValuesLoaded(ByVal pValues As SelUITableRows)
    Public Event FoundNodesLoaded(ByVal pValues As SelUITableRows)
    Public Event VariablesLoaded(ByVal pValues As SelUITableRows)
    ''' <summary>
    ''' pChildNodesLoaded is True and pParentNodeId holds the parent's NodeID when the nodes are
    ''' children of an expanded node. For the root level it is False with an empty id.
    ''' </summary>
    Public Event HierarchyNodesLoaded(ByVal pNodes As SelUITreeNodes, ByVal pChildNodesLoaded As Boolean, ByVal pParentNodeId As String)
    Public Event SearchAttributesChanged(ByVal pAttributes As SelUIAttributes)
    ''' <summary>
    ''' iIndex is the search slot, 0 to 2, whose context was rebuilt.
    ''' </summary>
    Public Event SearchAttrContextChanged(ByVal pAttrContext As ISelContext, ByVal iIndex As Integer)
    Public Event AttributesChanged()
    Public Event VarHierStateChanged()
    ''' <summary>
    ''' Raised from OnThreadFinished after the base has finished its own handling.
    ''' </summary>
    Public Event LoadingValuesCompleted()

#End Region '"Events"

#Region "Properties"
    ReadOnly Property Context() As ISelContext
        Get
            Return mContext
        End Get
    End Property

    ReadOnly Property Hierarchies() As SelUIHierarchies
        Get
            Return mHierarchies
        End Get
    End Property

    ReadOnly Property SearchAttributes() As SelUIAttributes
        Get
            Return mSearchAttributes
        End Get
    End Property

    ReadOnly Property Characteristic() As ISelInfoObject
        Get
            Return mCharacteristic
        End Get
    End Property

    ''' <summary>
    ''' Built by ChangeSearchConditions and reset to Nothing by RefreshSearchAttrContexts. The
    ''' search read and GetSearchValues use it as it stands at read time.
    ''' </summary>
    ReadOnly Property CurrentSearchConditions() As ISelHierSelectionConditions
        Get
            Return mCurSearchConditions
        End Get
    End Property

    ''' <summary>
    ''' A Nothing value is ignored. Any other value, even the same instance again, raises
    ''' AttributesChanged and asks for a data refresh.
    ''' </summary>
    Property Attributes() As ISelAttributes
        Get
            Return mAttributes
        End Get
        Set(ByVal Value As ISelAttributes)
            If Value IsNot Nothing Then
                ChangeAttributes(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter compares by reference, so assigning the instance that is already current neither
    ''' raises an event nor reloads data.
    ''' </summary>
    Property CurrentHierarchy() As SelUIHierarchy
        Get
            Return mCurrentHierarchy
        End Get
        Set(ByVal Value As SelUIHierarchy)
            If mCurrentHierarchy IsNot Value Then
                ChangeHierarchy(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A plain field with no event. CreateSelectionRowFromTag uses it as the hierarchy of each
    ''' selection while VariableHierarchyActive is True.
    ''' </summary>
    Friend Property CurrentVarHierarchy() As ISelFullSelectedValue
        Get
            Return mCurrentVarHierSelection
        End Get

        Set(ByVal value As ISelFullSelectedValue)
            mCurrentVarHierSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the selection object and starts no refresh.
    ''' GetDataReadParamsForCurrentState copies the flag into the values read parameters on the next
    ''' read.
    ''' </summary>
    Property OnlyAuthorizedValues() As Boolean
        Get
            Return Context.SelectionObject.ShowOnlyAuthorizedValues
        End Get
        Set(ByVal Value As Boolean)
            Context.SelectionObject.ShowOnlyAuthorizedValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a different date changes state, raises CurrentDateChanged and reloads.
    ''' </summary>
    Property CurrentDate() As Date
        Get
            Return mCurrentDate
        End Get
        Set(ByVal Value As Date)
            If mCurrentDate <> Value Then
                ChangeDate(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each slot is compared by reference, and only the slots that changed get a new context
    ''' through ChangeSearchAttrContext, one SearchAttrContextChanged event each. Value may hold at
    ''' most three entries, the size of the slot array; a longer array raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Property CurrentSearchAttributes() As SelUIAttribute()
        Get
            Return mCurSearchAttributes
        End Get
        Set(ByVal Value As SelUIAttribute())
            If Value IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Value.Length - 1
                    If mCurSearchAttributes(i) IsNot Value(i) Then
                        mCurSearchAttributes(i) = Value(i)
                        ChangeSearchAttrContext(i)
                    End If
                Next i
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the contexts slot by slot with no event and no rebuild.
    ''' </summary>
    Property CurrentSearchAttrContexts() As ISelContext()
        Get
            Return mCurSearchAttrContexts
        End Get

        Set(ByVal Value As ISelContext())
            If Value IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Value.Length - 1
                    If mCurSearchAttrContexts(i) IsNot Value(i) Then
                        mCurSearchAttrContexts(i) = Value(i)
                    End If
                Next i
            End If

        End Set

    End Property

    ''' <summary>
    ''' Unlike the other two array setters, this one always rebuilds the search conditions, even
    ''' when Value is Nothing or no slot changed.
    ''' </summary>
    Property CurrentSearchSelections() As ISelFullSelectedValues()
        Get
            Return mCurSearchSelections
        End Get
        Set(ByVal Value As ISelFullSelectedValues())
            If Value IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Value.Length - 1
                    If mCurSearchSelections(i) IsNot Value(i) Then
                        mCurSearchSelections(i) = Value(i)
                    End If
                Next i
            End If
            ChangeSearchConditions()
        End Set
    End Property

    ''' <summary>
    ''' Only a real change updates the flag, raises the view change and reloads, so the next read
    ''' switches between search results and normal data.
    ''' </summary>
    Property SearchIsActive() As Boolean
        Get
            Return mSearchIsActive
        End Get
        Set(ByVal value As Boolean)
            If value <> mSearchIsActive Then
                ChangeSearchIsActive(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A plain flag. CreateSearchAttributes sets it from whether any search attribute was found.
    ''' </summary>
    Property SearchIsAllowed() As Boolean
        Get
            Return mVarSearchAllow
        End Get
        Set(ByVal value As Boolean)
            mVarSearchAllow = value
        End Set
    End Property

#End Region '"Properties"

#Region "Public Methods"
    ''' <summary>
    ''' Does nothing for a Nothing node. Otherwise the read runs through FetchData on a separate
    ''' thread, and the result comes back as HierarchyNodesLoaded with pChildNodesLoaded True.
    ''' </summary>
    Public Sub ReadChildNodes(ByVal iParentNode As SelUITreeNode)

        ' fetch child nodes
        If iParentNode IsNot Nothing Then
            Dim lFetchData As FetchData = New FetchData(Me, iParentNode)
            SelUIThreadController.ExecuteInSeparateThread(lFetchData, True)
        End If
    End Sub

    ''' <summary>
    ''' Each row's Tag goes through CreateSelectionRowFromTag and then ToSelectionItem. The
    ''' selection object's concatenation and compound settings decide the form of each item.
    ''' </summary>
    Public Function GetSelectionFromTableRows(ByVal pRows As SelUITableRows) As SelUISelection

        Dim lResult As New SelUISelection
        For Each lRow As ISelUITableRow In pRows
            Dim lSelection As ISelFullSelectedValue = CreateSelectionRowFromTag(lRow.Tag)
            lResult.Add(SelUIUtil.ToSelectionItem(lSelection, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
        Next lRow
        Return lResult
    End Function

    ''' <summary>
    ''' Nodes whose Tag yields no selection, such as a Nothing tag or an unknown type, are skipped.
    ''' </summary>
    Public Function GetSelectionFromTreeNodes(ByVal pNodes As SelUITreeNodes) As SelUISelection

        Dim lResult As New SelUISelection
        For Each lNode As ISelUITreeNode In pNodes
            Dim lSelection As ISelFullSelectedValue = CreateSelectionRowFromTag(lNode.Tag)
            If lSelection IsNot Nothing Then
                lResult.Add(SelUIUtil.ToSelectionItem(lSelection, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
            End If
        Next lNode
        Return lResult

    End Function

    ''' <summary>
    ''' pDates is a VB Collection. For Each converts each item to Date, so an item that is not a
    ''' date raises an exception.
    ''' </summary>
    Public Function GetSelectionFromDateCollection(ByVal pDates As Collection) As SelUISelection

        Dim lResult As New SelUISelection
        For Each lDate As Date In pDates
            Dim lSelection As ISelFullSelectedValue = CreateSelectionRowFromTag(lDate)
            If lSelection IsNot Nothing Then
                lResult.Add(SelUIUtil.ToSelectionItem(lSelection, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
            End If
        Next lDate
        Return lResult

    End Function

    ''' <summary>
    ''' A Nothing input gives an empty selection and leaves eErrorValues untouched. If validation
    ''' returns Nothing, the selection is also empty, and eErrorValues then holds what the value
    ''' source reported.
    ''' </summary>
    Public Function GetSelectionFromDirectInput(ByVal pValue As String, ByRef eErrorValues As ISelFullSelectedValues) As SelUISelection

        Dim lResult As New SelUISelection
        Dim lSelectedValues As ISelFullSelectedValues
        If Not pValue Is Nothing Then
            lSelectedValues = ValidateValuesIfNeeded(pValue, Context.ValueSource, eErrorValues)
            If Not lSelectedValues Is Nothing Then
                For Each lSelection As ISelFullSelectedValue In lSelectedValues
                    lResult.Add(SelUIUtil.ToSelectionItem(lSelection, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
                Next lSelection
            End If
        End If
        Return lResult

    End Function

    ' triggers the validation of direct input values if the selector is in query mode and a valuesource exists
    ' if the selector is in input help mode values are validated and corrected by the given value source if this supports validations
    ' the entered value is compounded and the validation is executed on this compound value
    Private Function ValidateValuesIfNeeded(ByVal pDirectInputString As String,
                                        ByVal pValueSource As ISelGetMetaData,
                                        ByRef eErrorValues As ISelFullSelectedValues
                                        ) As ISelFullSelectedValues

        ' A source without validations has the default source validate; Context keeps its own.
        If pValueSource.SupportsValidations <> SELTSupport.SELTUseThirdParSup Then
            ' Only the local parameter is replaced, so Context.ValueSource itself is not changed.
            pValueSource = SelUIUtil.DefaultValueSource
        End If

        Dim lWarningText As String
        Dim lValidValues As ISelFullSelectedValues
        ' The value source fills lValidValues, eErrorValues and lWarningText through ByRef
        ' parameters.
        pValueSource.ValidateInputString(pDirectInputString, Context.SelectionObject, Context.SelectionObject.ActiveHierarchy, lValidValues, eErrorValues, lWarningText)
        ' GetWarningString returns an empty string when there are no error values, so the first
        ' branch is the case where every entry was valid.
        Dim lInvalidText As String = GetWarningString(eErrorValues)
        If lInvalidText = "" Then
            ' A single-value field keeps only the first valid value. For example, two valid
            ' entries become one, the first.
            If Context.SelectionObject.ValueMultiplicity = SELTMultiplicity.SELTSingle AndAlso lValidValues.Count > 0 Then
                Dim value As ISelFullSelectedValue = lValidValues(0)
                lValidValues.Clear()
                lValidValues.Add(value)
            End If
            ValidateValuesIfNeeded = lValidValues
        Else
            ' Query mode shows a warning but accepts the invalid entries as well. They are moved
            ' into the valid list and eErrorValues is cleared, so the caller sees no errors.
            If Context.ExecutionMode = SELTExecutionMode.SELTQuery Then
                SELErrorHandler.ShowWarning(lInvalidText)
                For Each lError As ISelFullSelectedValue In eErrorValues
                    lValidValues.Add(lError)
                Next
                ' This runs after the errors were appended, so the value kept is the first valid
                ' entry if there was one, or otherwise the first invalid entry.
                If Context.SelectionObject.ValueMultiplicity = SELTMultiplicity.SELTSingle Then
                    Dim value As ISelFullSelectedValue = lValidValues(0)
                    lValidValues.Clear()
                    lValidValues.Add(value)
                End If
                eErrorValues.Clear()
                ValidateValuesIfNeeded = lValidValues
            ElseIf Context.ExecutionMode = SELTExecutionMode.SELTSearchHelp Or
                   Context.ExecutionMode = SELTExecutionMode.SELTFilter Or
                   Context.ExecutionMode = SELTExecutionMode.Default Then
                ' The default mode reports invalid entries as the value field (SelUICtrlDDBox)
                ' does in it, and keeps the valid ones.
                Dim lFilteredErrorValues As New SelSelectedValues("dummy")
                ' lFilteredErrorValues gathers entries that are rejected and reported as errors.
                ' lFilterValues gathers pattern entries that are accepted but shown as a warning.
                Dim lFilterValues As New SelSelectedValues("dummy")
                Dim lAllowContainsPattern As Boolean = Context.AllowContainsPattern
                For Each lError As ISelFullSelectedValue In eErrorValues
                    ' Only CP and NP pattern entries can still be accepted. That requires the
                    ' context to allow contains patterns and a multiplicity that is not single;
                    ' any other invalid entry is rejected.
                    If lError.ValueOperator.Equals("CP") Or lError.ValueOperator.Equals("NP") Then
                        If lAllowContainsPattern And Context.SelectionObject.ValueMultiplicity <> SELTMultiplicity.SELTSingle Then
                            lValidValues.Add(lError)
                            lFilterValues.Add(lError)
                        Else
                            lFilteredErrorValues.Add(lError)
                        End If
                    Else
                        lFilteredErrorValues.Add(lError)
                    End If
                Next
                lInvalidText = GetWarningString(lFilterValues)
                Dim lErrorText As String = GetWarningString(lFilteredErrorValues)

                ' Accepted pattern entries produce a warning, while rejected entries produce a
                ' separate error message.
                If lInvalidText <> "" Then
                    SELErrorHandler.ShowWarning(lInvalidText)
                End If
                If lErrorText <> "" Then
                    SELErrorHandler.ShowError(lErrorText)
                End If

                ' Nothing, rather than an empty collection, tells GetSelectionFromDirectInput to
                ' return an empty selection.
                If lValidValues.Count <> 0 Then
                    ValidateValuesIfNeeded = lValidValues
                Else
                    ValidateValuesIfNeeded = Nothing
                End If
            Else
                ' Any other execution mode drops the input and shows no message.
                ValidateValuesIfNeeded = Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds one message from the fixed text and each ValueLowExt. For values X and Y the result
    ''' is the text, then " : X; Y; ", with a trailing separator. Nothing or an empty collection
    ''' gives an empty string.
    ''' </summary>
    Private Function GetWarningString(ByVal iErrorValues As ISelFullSelectedValues) As String

        GetWarningString = ""
        If iErrorValues IsNot Nothing AndAlso iErrorValues.Count > 0 Then
            GetWarningString = SELTexts.ValueNotInMasterData + " : "
            For Each lValue As ISelFullSelectedValue In iErrorValues
                GetWarningString = GetWarningString + lValue.ValueLowExt + "; "
            Next
        End If

    End Function

    ''' <summary>
    ''' Fills the three search slots from the one-based attribute collection. With two or more
    ''' attributes, slot 0 gets the first and slots 1 and 2 get the second. With one, all three get
    ''' it. With none, the three slots stay Nothing. The ElseIf test treats any non-zero count as
    ''' True.
    ''' </summary>
    Public Function GetInitialSearchAttributes() As SelUIAttribute()

        Dim lResult(2) As SelUIAttribute
        If mSearchAttributes.Count > 1 Then
            lResult = New SelUIAttribute() {mSearchAttributes(1), mSearchAttributes(2), mSearchAttributes(2)}
        ElseIf mSearchAttributes.Count Then
            lResult = New SelUIAttribute() {mSearchAttributes(1), mSearchAttributes(1), mSearchAttributes(1)}
        End If
        Return lResult

    End Function

    ''' <summary>
    ''' Returns False whenever no variable hierarchy is active. A matching name sets True. The
    ''' version check runs only when the version flag is SELTLowHigh, and the date check compares
    ''' HierDateTo with the hierarchy's DateTo formatted as yyyyMMdd. A date flag of SELTNoFlag
    ''' always gives False. The later checks can only clear the result, so True needs a name match.
    ''' </summary>
    Friend Function IsVarHierSameAsActiveHier(ByVal iVarHierValue As ISelFullSelectedValue, ByVal iHierarchy As SelUIHierarchy) As Boolean
        IsVarHierSameAsActiveHier = False
        If VariableHierarchyActive Then

            If iVarHierValue.HierName = iHierarchy.Name Then
                IsVarHierSameAsActiveHier = True
            End If
            If iVarHierValue.HierVersionFlag = SELTLowHighFlag.SELTLowHigh Then
                If iVarHierValue.HierVersion <> iHierarchy.Version Then
                    IsVarHierSameAsActiveHier = False
                End If
            End If
            If iVarHierValue.HierDateToFlag = SELTLowHighFlag.SELTLowHigh Then
                If iVarHierValue.HierDateTo <> iHierarchy.DateTo.ToString("yyyyMMdd") Then
                    IsVarHierSameAsActiveHier = False
                End If
            ElseIf iVarHierValue.HierDateToFlag = SELTLowHighFlag.SELTNoFlag Then
                IsVarHierSameAsActiveHier = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens a modal selector on the current hierarchy so the user can pick a start node for a
    ''' hierarchy search. CurrentHierarchy must have a FullHierarchy. The chosen selections go into
    ''' slot 1, whose first entry's Tag ChangeSearchConditions later uses as ParentNodeId.
    ''' Cancelling returns Nothing and keeps the earlier slot 1 selections.
    ''' </summary>
    Public Function GetSearchParentNode() As SelUISelectionItem
        Dim lDialog As SelUIDialog
        Dim lHierContext As ISelContext
        Dim lNewParentNode As SelUISelectionItem = Nothing

        ' The hierarchy's DateTo is passed as yyyy-MM-dd text, together with its technical name
        ' and version.
        lHierContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, mContext.SelectionObject.TechName, mContext.SelectionObject.InfoProviderName, CurrentHierarchy.FullHierarchy.TechName, CurrentHierarchy.FullHierarchy.Version, SELConvert.ToDateFormat(mCurrentHierarchy.FullHierarchy.DateTo, "yyyy-MM-dd"))
        lHierContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.EmptyValue
        lHierContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.EmptyValue
        lHierContext.SelectionObject.HierMultiplicity = SELTMultiplicity.SELTSingle
        lHierContext.SelectionObject.AllowFavourites = False
        lHierContext.SelectionObject.AllowHistory = False
        lHierContext.SelectionObject.AllowRestrictions = False
        lHierContext.SelectionObject.HierMultiplicity = SELTMultiplicity.SELTSingle
        lHierContext.SelectionObject.IsHierarchyActive = True
        ' The read mode, session handle, execution mode and value-help parameters are copied from
        ' this controller's context, so the dialog reads with the same settings.
        lHierContext.SelectionObject.ReadMode = Context.SelectionObject.ReadMode
        lHierContext.SelectionObject.SessionHandle = Context.SelectionObject.SessionHandle
        lHierContext.SelectorType = SELTSelectorType.SELTOneField
        lHierContext.ExecutionMode = mContext.ExecutionMode
        lHierContext.SelectionObject.VHParameters = Context.SelectionObject.VHParameters

        ' Slot 1's context is replaced before the dialog opens, whether or not the user confirms.
        mCurSearchAttrContexts(1) = lHierContext

        lDialog = New SelUIDialog
        lDialog.SelectorContext = lHierContext
        If lDialog.ShowSelector Then
            mCurSearchSelections(1) = lDialog.Selections
            If mCurSearchSelections(1) IsNot Nothing Then
                lNewParentNode = SelUIUtil.ToSelectionItem(mCurSearchSelections(1)(0), Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic)
            End If
        End If
        Return lNewParentNode
    End Function
    ''' <summary>
    ''' Clears the search conditions and rebuilds slot 0's context. With a flat list it follows slot
    ''' 0's attribute; if that slot is Nothing, no event is raised. With a hierarchy, slot 0 gets a
    ''' plain context for the characteristic with value help switched off, because it only carries
    ''' the search text.
    ''' </summary>
    Public Sub RefreshSearchAttrContexts()

        mCurSearchConditions = Nothing
        If CurrentHierarchy.IsFlatList Then
            ChangeSearchAttrContext(0)
        Else
            mCurSearchAttrContexts(0) = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, mContext.SelectionObject.TechName)
            mCurSearchAttrContexts(0).ExecutionMode = mContext.ExecutionMode
            mCurSearchAttrContexts(0).SelectionObject.AllowValueHelp = False
            mCurSearchAttrContexts(0).SelectionObject.MetaDataLoaded = True
            RaiseEvent SearchAttrContextChanged(mCurSearchAttrContexts(0), 0)
        End If
    End Sub

#End Region '"Public Methods"

#Region "Private parts"

    Private mHierarchies As SelUIHierarchies
    Private mAttributes As ISelAttributes
    Private mSearchAttributes As SelUIAttributes
    ''' <summary>
    ''' The three arrays have upper bound 2, so they hold three slots, indexed 0 to 2.
    ''' </summary>
    Private mCurSearchAttributes(2) As SelUIAttribute
    Private mCurSearchAttrContexts(2) As ISelContext
    Private mCurSearchSelections(2) As ISelFullSelectedValues
    ''' <summary>
    ''' Nothing until the first ChangeSearchConditions call and again after
    ''' RefreshSearchAttrContexts.
    ''' </summary>
    Private mCurSearchConditions As ISelHierSelectionConditions
    Private mCharacteristic As ISelInfoObject
    Private mCurrentHierarchy As SelUIHierarchy
    Private mCurrentVarHierSelection As ISelFullSelectedValue
    ''' <summary>
    ''' Set to today by CreateFromContext. Fixed-value reads pass it on as the read date.
    ''' </summary>
    Private mCurrentDate As Date
    Private mSearchIsActive As Boolean
    ''' <summary>
    ''' Changed only through VariableHierarchyActive, which raises VarHierStateChanged.
    ''' </summary>
    Private mVarHierIsActive As Boolean
    Private mVarSearchAllow As Boolean

#Region "Read child nodes"
    ''' <summary>
    ''' Carries the controller and the parent node onto the worker thread. Because Execute builds
    ''' the read parameters there, they use the hierarchy that is current when the thread runs, not
    ''' when ReadChildNodes was called.
    ''' </summary>
    Private Class FetchData
        Implements ISelThreadExecutable

        Private pController As SelUIToolSingleValuesController
        Private pParentNode As SelUITreeNode

        Public Sub New(ByVal iController As SelUIToolSingleValuesController,
                    ByVal iParentNode As SelUITreeNode)

            pController = iController
            pParentNode = iParentNode
        End Sub

        Public Sub Execute() Implements ISelThreadExecutable.Execute
            Try

                ' get read params
                Dim lReadParams As SelUIDataReadParams = pController.GetDataReadParamsForChildNodesRead(pParentNode)
                ' create new thread with entry
                pController.GetDataAndNotifyUIIfNeeded(lReadParams)

            Catch ex As ThreadAbortException
                ' ResetAbort cancels the pending abort, so the ThreadAbortException is not
                ' rethrown when the Catch block ends and the thread finishes normally. Other
                ' exceptions are not caught here.
                Thread.ResetAbort()
            End Try
        End Sub

    End Class

#End Region '"Read child nodes"

#Region "View"
    ''' <summary>
    ''' Builds exactly one view. A date characteristic gets the calendar view with variable
    ''' selection off. Anything else gets fixed values, with variable selection allowed only when
    ''' restrictions are allowed and the value source supports search in some form.
    ''' </summary>
    Private Sub CreateViews()

        mViews = New SelUIViews
        Dim lView As SelUIView
        Dim lAllowVarSelection As Boolean = mContext.SelectionObject.AllowRestrictions AndAlso mContext.ValueSource.SupportsSearch <> SELTSupport.SELTDoesNotSupport

        If mContext.SelectionObject.IsDate() Then
            lView = New SelUIView(SelUIViewType.Calendar, SELTexts.Calendar, False)
        Else
            lView = New SelUIView(SelUIViewType.FixValues, SELTexts.FixedValues, lAllowVarSelection)
        End If
        mViews.Add(lView)
        ' The view collection is one-based, so index 1 is the view just added.
        mCurrentView = mViews(1)

    End Sub

#End Region '"View"
    ''' <summary>
    ''' With an active hierarchy, only that hierarchy is offered. Otherwise a flat list entry comes
    ''' first unless only hierarchies are allowed, followed by every hierarchy of the selection
    ''' object when HierMultiplicity is positive. lMainHierCount ends as the one-based position of
    ''' the presentation hierarchy. For example, with the list entry present and the presentation
    ''' hierarchy at index 2, the positions are list 1, then 2, 3, 4, so 2 + 2 = 4.
    ''' </summary>
    Private Sub CreateHierarchies()
        Dim lMainHierCount As Integer = 0
        Dim lVarHierCount As Integer = 0
        Dim lHierarchy As ISelHierarchy


        mHierarchies = New SelUIHierarchies
        ' temp. value
        If mContext.SelectionObject.IsHierarchyActive Then
            SELUIUtil.GetBestMatchedHierarchy(mContext.SelectionObject.ActiveHierarchy, mContext.SelectionObject.Hierarchies, mContext.ValueSource)
            mHierarchies.Add(CreateHierarchy(mContext.SelectionObject.ActiveHierarchy))
        Else
            If Not mContext.SelectionObject.AllowOnlyHierarchies Then
                ' Fixed values
                mHierarchies.AddListHierarchy()
            End If
            ' Variable values
            If mContext.SelectionObject.HierMultiplicity > 0 Then
                For lVarHierCount = 0 To mContext.SelectionObject.Hierarchies.Count - 1
                    lHierarchy = mContext.SelectionObject.Hierarchies(lVarHierCount)
                    If mContext.SelectionObject.PresentationHierarchy IsNot Nothing Then
                        ' The presentation hierarchy's TempHierValue takes precedence over the
                        ' active hierarchy's when both exist.
                        lHierarchy.TempHierValue = mContext.SelectionObject.PresentationHierarchy.TempHierValue
                    ElseIf mContext.SelectionObject.ActiveHierarchy IsNot Nothing Then
                        lHierarchy.TempHierValue = mContext.SelectionObject.ActiveHierarchy.TempHierValue
                    End If
                    mHierarchies.Add(CreateHierarchy(lHierarchy))
                    ' A TechName match records the zero-based index. If several entries match, the
                    ' last one wins.
                    If Me.Context.SelectionObject.PresentationHierarchy IsNot Nothing AndAlso Me.Context.SelectionObject.PresentationHierarchy.TechName = lHierarchy.TechName Then
                        lMainHierCount = lVarHierCount
                    End If
                Next lVarHierCount
                ' Shifts the index to the collection position: +1 when hierarchies start at
                ' position 1, +2 when the list entry sits before them.
                If mContext.SelectionObject.AllowOnlyHierarchies Then lMainHierCount += 1 Else lMainHierCount += 2
            End If
        End If

        ' An empty result still gets a list entry, so mCurrentHierarchy is never left Nothing
        ' here. The index is 0 when the hierarchies were not walked (fixed hierarchy, none allowed).
        If mHierarchies.Count > 0 Then
            If Not Me.Context.SelectionObject.PresentationHierarchy Is Nothing AndAlso lMainHierCount > 0 Then
                mCurrentHierarchy = mHierarchies(lMainHierCount)
            Else
                mCurrentHierarchy = mHierarchies(1)
            End If
        Else
            mHierarchies.AddListHierarchy()
            mCurrentHierarchy = mHierarchies(1)

        End If
    End Sub

    Private Sub CreateAttributes()

    End Sub

#Region "Search"
    ''' <summary>
    ''' Rebuilds the conditions from scratch on each call. In a flat list, every selection in each
    ''' of the three slots becomes one condition, so every slot must hold an attribute; a Nothing
    ''' slot raises NullReferenceException. In a hierarchy, at most one condition is built from
    ''' slots 0, 1 and 2.
    ''' </summary>
    Private Sub ChangeSearchConditions()
        Dim lCondition As ISelHierSelectionCondition
        Dim lSelections As ISelFullSelectedValues
        Dim lCount As Integer
        Dim lType As AttributeType
        Dim lTextType As SELTTextType

        mCurSearchConditions = New SelHierSelectionConditions("dummy")
        If CurrentHierarchy.IsFlatList Then
            For lCount = 0 To CurrentSearchAttributes.Length - 1
                lType = mCurSearchAttributes(lCount).AttributeType
                lSelections = CurrentSearchSelections(lCount)
                If lSelections IsNot Nothing AndAlso lSelections.Count > 0 Then
                    For Each lSelection As ISelFullSelectedValue In lSelections
                        lCondition = New SelHierSelectionCondition
                        lCondition.ObjName = lSelection.InfoObjectName
                        lCondition.LowValue = lSelection.ValueLowExt
                        lCondition.HighValue = lSelection.ValueHighExt
                        lCondition.Operator = SELConvert.ToOperatorType(lSelection.ValueOperator)
                        lCondition.Sign = SELConvert.ToSignType(lSelection.ValueSign)
                        Dim attr As ISelAttribute = mCurSearchAttributes(lCount).Tag
                        ' When the attribute accepts operators in key format, the condition
                        ' switches to key format and uses the NC value variants in place of the
                        ' external values set just above.
                        If attr.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatKey) Then
                            lCondition.PresentationFormat = SELTPresFormat.SELTPresFormatKey
                            lCondition.LowValue = lSelection.ValueLowExtNC
                            lCondition.HighValue = lSelection.ValueHighExtNC
                        End If
                        ' Text attributes override both the key format and the selection's own
                        ' operator. The format comes from DetermineSearchTextType, and the
                        ' operator is contains-pattern when that format allows it, otherwise
                        ' equal.
                        If lType = AttributeType.ValueText OrElse lType = AttributeType.AttrText Then

                            lTextType = DetermineSearchTextType(attr, DisplayTextType)
                            lCondition.PresentationFormat = SELConvert.ToPresentationFormat(lTextType)
                            If attr.GetAllowedOperators(lCondition.PresentationFormat).ContainsPattern Then
                                lCondition.Operator = SELTOperatorType.SELTContainsPattern
                            Else
                                lCondition.Operator = SELTOperatorType.SELTEqual
                            End If

                        End If
                        mCurSearchConditions.Add(lCondition)

                    Next
                End If
            Next lCount
        Else
            lCondition = New SelHierSelectionCondition
            lSelections = CurrentSearchSelections(0)
            If lSelections IsNot Nothing AndAlso lSelections.Count > 0 Then
                ' The search text is slot 0's first value text. Without it, the object name is
                ' taken from the chosen parent node in slot 1.
                lCondition.ObjName = lSelections(0).InfoObjectName
                lCondition.LowValue = lSelections(0).ValueLowText
            Else
                If CurrentSearchSelections(1) IsNot Nothing AndAlso CurrentSearchSelections(1).Count > 0 Then
                    lCondition.ObjName = CurrentSearchSelections(1)(0).InfoObjectName
                End If
            End If
            lCondition.Operator = SELTOperatorType.SELTContainsPattern      ' for test
            lCondition.Sign = SELTSignType.SELTIncluding        ' for test

            ' set start node info
            If CurrentSearchSelections(1) IsNot Nothing AndAlso CurrentSearchSelections(1).Count > 0 Then
                ' The parent node's Tag is expected to hold the node id as a string.
                lCondition.ParentNodeId = CType(CurrentSearchSelections(1)(0).Tag, String)
            End If

            ' set max search level
            If CurrentSearchSelections(2) IsNot Nothing AndAlso CurrentSearchSelections(2).Count > 0 Then
                ' The maximum depth is slot 2's first low value as an integer.
                lCondition.MaxSearchLevel = CType(CurrentSearchSelections(2)(0).ValueLowInt, Integer)
            End If

            ' A condition with no object name is dropped. So with neither search text nor a parent
            ' node, the hierarchy search has no condition.
            If lCondition.ObjName IsNot Nothing AndAlso lCondition.ObjName <> "" Then

                mCurSearchConditions.Add(lCondition)
            End If
        End If
    End Sub

#End Region '"Search"

    ''' <summary>
    ''' Order matters: the key-date flag is set before the event and the refresh, so listeners and
    ''' the following read both see it. It is set only in query mode, for a time-dependent structure
    ''' and a hierarchy that is not a flat list.
    ''' </summary>
    Private Sub ChangeHierarchy(ByVal pHier As SelUIHierarchy)

        ' set valid on date if needed
        If Me.Context.ExecutionMode = SELTExecutionMode.SELTQuery Then
            If Context.SelectionObject.IsStructureTimeDependent AndAlso Not pHier.IsFlatList Then
                pHier.FullHierarchy.UseKeyDate = True
            End If
        End If
        mCurrentHierarchy = pHier
        RaiseEvent CurrentHierarchyChanged()
        UpdateDataIfNeeded()

    End Sub

    ''' <summary>
    ''' Same pattern as ChangeHierarchy: store, notify, then reload.
    ''' </summary>
    Private Sub ChangeDate(ByVal pDate As Date)

        mCurrentDate = pDate
        RaiseEvent CurrentDateChanged()
        UpdateDataIfNeeded()
    End Sub

    Private Sub ChangeAttributes(ByVal pAttributes As ISelAttributes)

        mAttributes = pAttributes
        RaiseEvent AttributesChanged()
        UpdateDataIfNeeded()

    End Sub

    Private Sub ChangeSearchIsActive(ByVal pFlag As Boolean)

        mSearchIsActive = pFlag
        ' The base raises the view change, because the search flag decides between search results
        ' and normal data in GetDataReadParamsForCurrentState.
        RaiseCurrentViewChanged()
        UpdateDataIfNeeded()

    End Sub

#Region "Search"
    ''' <summary>
    ''' Short, medium and long texts are first treated as SELTText. Each requested type then tries
    ''' its own format first and falls back in a fixed order. For example, if ExtKey is requested
    ''' and the attribute supports Ext and ExtText but not ExtKey, the result is SELTText. If no
    ''' format is supported, or the input type is none of these, the result is SELTNoText.
    ''' </summary>
    Private Function DetermineSearchTextType(ByVal iSelAttribute As ISelAttribute, ByVal iCurrentTextType As SELTTextType) As SELTTextType

        DetermineSearchTextType = SELTTextType.SELTNoText
        ' The short, medium and long texts that the settings choose are texts as well.
        Select Case iCurrentTextType
            Case SELTTextType.ShortText, SELTTextType.MediumText, SELTTextType.LongText
                iCurrentTextType = SELTTextType.SELTText
        End Select
        If iCurrentTextType = SELTTextType.SELTText Then
            If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExt) Then
                DetermineSearchTextType = SELTTextType.SELTText
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtKey) Then
                DetermineSearchTextType = SELTTextType.SELTExtKey
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtText) Then
                DetermineSearchTextType = SELTTextType.SELTExtText
            End If
        ElseIf iCurrentTextType = SELTTextType.SELTExtKey Then
            If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtKey) Then
                DetermineSearchTextType = SELTTextType.SELTExtKey
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExt) Then
                DetermineSearchTextType = SELTTextType.SELTText
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtText) Then
                DetermineSearchTextType = SELTTextType.SELTExtText
            End If
        ElseIf iCurrentTextType = SELTTextType.SELTExtText Then
            If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtText) Then
                DetermineSearchTextType = SELTTextType.SELTExtText
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExt) Then
                DetermineSearchTextType = SELTTextType.SELTText
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtKey) Then
                DetermineSearchTextType = SELTTextType.SELTExtKey
            End If
        ElseIf iCurrentTextType = SELTTextType.SELTNoText Then
            If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExt) Then
                DetermineSearchTextType = SELTTextType.SELTText
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtKey) Then
                DetermineSearchTextType = SELTTextType.SELTExtKey
            ElseIf iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtText) Then
                DetermineSearchTextType = SELTTextType.SELTExtText
            End If
        End If
    End Function
    ''' <summary>
    ''' True as soon as any of the three external formats is supported and allows contains-pattern
    ''' or equal. Formats are checked in the order Ext, ExtKey, ExtText.
    ''' </summary>
    Private Function SupportsTextSearch(ByVal iSelAttribute As ISelAttribute) As Boolean

        Dim lOps As SelAllowedOperators
        If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExt) Then
            lOps = iSelAttribute.GetAllowedOperators(SELTPresFormat.SELTPresFormatExt)
            If lOps.ContainsPattern OrElse lOps.Equal Then
                Return True
            End If
        End If
        If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtKey) Then
            lOps = iSelAttribute.GetAllowedOperators(SELTPresFormat.SELTPresFormatExtKey)
            If lOps.ContainsPattern OrElse lOps.Equal Then
                Return True
            End If
        End If
        If iSelAttribute.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatExtText) Then
            lOps = iSelAttribute.GetAllowedOperators(SELTPresFormat.SELTPresFormatExtText)
            If lOps.ContainsPattern OrElse lOps.Equal Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Adds entries in a fixed order: the characteristic's text, its key, then text and key for
    ''' each attribute. For example, a characteristic with text and key plus one attribute that
    ''' supports only key gives three entries, and GetInitialSearchAttributes places the first two
    ''' into the slots. Each label is the display text followed by the kind in parentheses.
    ''' </summary>
    Private Sub CreateSearchAttributes()

        Dim lAttr As ISelAttribute
        Dim lAttribute As SelUIAttribute

        mSearchAttributes = New SelUIAttributes
        If SupportsTextSearch(Characteristic) Then
            lAttribute = New SelUIAttribute(AttributeType.ValueText, Characteristic.DisplayText + " (" + SELTexts.Text + ") ", Characteristic)
            mSearchAttributes.Add(lAttribute)
        End If
        If Characteristic.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatKey) Then
            lAttribute = New SelUIAttribute(AttributeType.ValueKey, Characteristic.DisplayText + " (" + SELTexts.Key + ") ", Characteristic)
            mSearchAttributes.Add(lAttribute)
        End If
        For Each lAttr In Characteristic.Attributes
            If SupportsTextSearch(lAttr) Then
                lAttribute = New SelUIAttribute(AttributeType.AttrText, lAttr.DisplayText + " (" + SELTexts.Text + ") ", lAttr)
                mSearchAttributes.Add(lAttribute)
            End If
            If lAttr.SupportsSelectionOperators(SELTPresFormat.SELTPresFormatKey) Then
                lAttribute = New SelUIAttribute(AttributeType.AttrKey, lAttr.DisplayText + " (" + SELTexts.Key + ") ", lAttr)
                mSearchAttributes.Add(lAttribute)
            End If
        Next
        If mSearchAttributes.Count = 0 Then
            SearchIsAllowed = False
            'Info : no search available
        Else
            SearchIsAllowed = True
        End If

    End Sub

    ''' <summary>
    ''' An empty slot is left alone and raises no event. Attribute types get a new default context
    ''' for that attribute's TechName. Value types get a value-help copy of this controller's
    ''' selection object. Key types allow several ranges and values plus the exclude option, and
    ''' variables are turned off for every type. The CType casts require the new selection object to
    ''' implement ISelAttribute; otherwise they raise InvalidCastException.
    ''' </summary>
    Private Sub ChangeSearchAttrContext(ByVal iIndex As Integer)

        If mCurSearchAttributes(iIndex) IsNot Nothing Then

            If mCurSearchAttributes(iIndex).AttributeType = AttributeType.AttrKey Then
                mCurSearchAttrContexts(iIndex) = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, CType(mCurSearchAttributes(iIndex).Tag, ISelAttribute).TechName)
                mCurSearchAttrContexts(iIndex).ExecutionMode = mContext.ExecutionMode
                mCurSearchAttrContexts(iIndex).SelectionObject.AllowVariables = False
                mCurSearchAttrContexts(iIndex).DisplayFormat = SELTPresentation.SELTKey
                mCurSearchAttrContexts(iIndex).SelectionObject.RangeMultiplicity = SELTMultiplicity.SELTMultiple
                mCurSearchAttrContexts(iIndex).SelectionObject.ValueMultiplicity = SELTMultiplicity.SELTMultiple
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).AllowExcludeOption = True
            ElseIf mCurSearchAttributes(iIndex).AttributeType = AttributeType.AttrText Then
                mCurSearchAttrContexts(iIndex) = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, CType(mCurSearchAttributes(iIndex).Tag, ISelAttribute).TechName)
                mCurSearchAttrContexts(iIndex).ExecutionMode = mContext.ExecutionMode
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).MetaDataLoaded = True
                mCurSearchAttrContexts(iIndex).SelectionObject.AllowVariables = False
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).AllowValueHelp = False
            ElseIf mCurSearchAttributes(iIndex).AttributeType = AttributeType.ValueKey Then
                mCurSearchAttrContexts(iIndex) = SELUIUtil.CopyToValueHelpContext(mContext.SelectionObject, mContext.ValueSource, True)
                mCurSearchAttrContexts(iIndex).ExecutionMode = mContext.ExecutionMode
                mCurSearchAttrContexts(iIndex).ValueSource = mContext.ValueSource
                mCurSearchAttrContexts(iIndex).SelectionObject.AllowVariables = False
                mCurSearchAttrContexts(iIndex).DisplayFormat = SELTPresentation.SELTKey
                mCurSearchAttrContexts(iIndex).SelectionObject.RangeMultiplicity = SELTMultiplicity.SELTMultiple
                mCurSearchAttrContexts(iIndex).SelectionObject.ValueMultiplicity = SELTMultiplicity.SELTMultiple
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).AllowExcludeOption = True
            ElseIf mCurSearchAttributes(iIndex).AttributeType = AttributeType.ValueText Then
                mCurSearchAttrContexts(iIndex) = SELUIUtil.CopyToValueHelpContext(mContext.SelectionObject, mContext.ValueSource, False)
                mCurSearchAttrContexts(iIndex).ExecutionMode = mContext.ExecutionMode
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).MetaDataLoaded = True
                mCurSearchAttrContexts(iIndex).SelectionObject.AllowVariables = False
            Else
                ' Any other attribute type is set up the same way as ValueText.
                mCurSearchAttrContexts(iIndex) = SELUIUtil.CopyToValueHelpContext(mContext.SelectionObject, mContext.ValueSource, False)
                mCurSearchAttrContexts(iIndex).ExecutionMode = mContext.ExecutionMode
                CType(mCurSearchAttrContexts(iIndex).SelectionObject, ISelAttribute).MetaDataLoaded = True
                mCurSearchAttrContexts(iIndex).SelectionObject.AllowVariables = False
            End If
            RaiseEvent SearchAttrContextChanged(mCurSearchAttrContexts(iIndex), iIndex)

        End If

    End Sub

#End Region '"Search"

    ''' <summary>
    ''' For search results, the choice between FoundValuesLoaded and FoundNodesLoaded follows the
    ''' current hierarchy at notification time. For a new entry, the table and tree results are
    ''' checked independently. For an existing entry, the tree event fires only when there is no
    ''' table result and the data type is Nodes.
    ''' </summary>
    Protected Overrides Sub NotifyUIWithDataIfNeeded(ByVal lCacheEntry As SelUICacheEntry, ByVal lIsNewEntry As Boolean)
        If lIsNewEntry Then
            ' It is a new cache entry
            If lCacheEntry.TableDataResult IsNot Nothing Then
                If lCacheEntry.DataReadParams.DataType = SelUIDataType.Values Then
                    RaiseEvent AllValuesLoaded(lCacheEntry.TableDataResult)
                ElseIf lCacheEntry.DataReadParams.DataType = SelUIDataType.SearchResults Then
                    If CurrentHierarchy.IsFlatList Then
                        RaiseEvent FoundValuesLoaded(lCacheEntry.TableDataResult)
                    Else
                        RaiseEvent FoundNodesLoaded(lCacheEntry.TableDataResult)
                    End If
                ElseIf lCacheEntry.DataReadParams.DataType = SelUIDataType.Variables Then
                    RaiseEvent VariablesLoaded(lCacheEntry.TableDataResult)
                End If
            End If
            If lCacheEntry.TreeDataResult IsNot Nothing Then
                If lCacheEntry.DataReadParams.NodesReadParams.ParentNode IsNot Nothing Then
                    RaiseEvent HierarchyNodesLoaded(lCacheEntry.TreeDataResult, True, lCacheEntry.DataReadParams.NodesReadParams.ParentNode.NodeID)
                Else
                    RaiseEvent HierarchyNodesLoaded(lCacheEntry.TreeDataResult, False, "")
                End If
            End If
        Else
            ' It is an existing cache entry got the response
            If lCacheEntry.TableDataResult IsNot Nothing Then
                If lCacheEntry.DataReadParams.DataType = SelUIDataType.Values Then
                    RaiseEvent AllValuesLoaded(lCacheEntry.TableDataResult)
                ElseIf lCacheEntry.DataReadParams.DataType = SelUIDataType.SearchResults Then
                    If CurrentHierarchy.IsFlatList Then
                        RaiseEvent FoundValuesLoaded(lCacheEntry.TableDataResult)
                    Else
                        RaiseEvent FoundNodesLoaded(lCacheEntry.TableDataResult)
                    End If
                Else
                    If lCacheEntry.DataReadParams.DataType = SelUIDataType.Variables Then
                        If lCacheEntry.TableDataResult IsNot Nothing Then
                            RaiseEvent VariablesLoaded(lCacheEntry.TableDataResult)
                        End If
                    End If
                End If
            Else
                If lCacheEntry.DataReadParams.DataType = SelUIDataType.Nodes Then
                    If lCacheEntry.TreeDataResult IsNot Nothing Then
                        If lCacheEntry.DataReadParams.NodesReadParams.ParentNode IsNot Nothing Then
                            RaiseEvent HierarchyNodesLoaded(lCacheEntry.TreeDataResult, True, lCacheEntry.DataReadParams.NodesReadParams.ParentNode.NodeID)
                        Else
                            RaiseEvent HierarchyNodesLoaded(lCacheEntry.TreeDataResult, False, "")
                        End If
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' The entry always carries the read parameters. Only Values, Nodes and SearchResults get a
    ''' result; any other data type leaves both results Nothing, so no Loaded event follows.
    ''' </summary>
    Protected Overrides Function GetData(ByVal pDataReadParams As SelUIDataReadParams) As SelUICacheEntry
        Dim lNewEntry As SelUICacheEntry = New SelUICacheEntry
        lNewEntry.DataReadParams = pDataReadParams
        Select Case pDataReadParams.DataType
            Case SelUIDataType.Values
                lNewEntry.TableDataResult = GetValues(pDataReadParams.ValuesReadParams, pDataReadParams.Date)
            Case SelUIDataType.Nodes
                lNewEntry.TreeDataResult = GetNodes(pDataReadParams.NodesReadParams, pDataReadParams.Date)
            Case SelUIDataType.SearchResults
                lNewEntry.TableDataResult = GetSearchValues(pDataReadParams.SearchReadParams, pDataReadParams.Date)
        End Select
        Return lNewEntry

    End Function

    ''' <summary>
    ''' The fixed-values view reads search results while a search is active, values for a flat list,
    ''' and otherwise the root nodes of the hierarchy, with no ParentNode set. Only this view sets
    ''' the date. The calendar view reads nodes for a hierarchy and returns Nothing for a flat list,
    ''' so no read takes place.
    ''' </summary>
    Protected Overrides Function GetDataReadParamsForCurrentState() As SelUIDataReadParams
        Dim lReadParams As New SelUIDataReadParams

        With lReadParams
            Select Case mCurrentView.ViewType
                Case SelUIViewType.FixValues
                    If SearchIsActive Then
                        ' read values for search result
                        .DataType = SelUIDataType.SearchResults
                        .SearchReadParams = New SelUISearchReadParams
                        .SearchReadParams.SearchConditions = mCurSearchConditions
                        .SearchReadParams.SearchHierarchy = CurrentHierarchy
                    ElseIf mCurrentHierarchy.IsFlatList Then
                        ' read values for current node for selected hierarchy
                        .DataType = SelUIDataType.Values
                        .ValuesReadParams = New SelUIValuesReadParams
                        .ValuesReadParams.OnlyAuthorizedValues = Context.SelectionObject.ShowOnlyAuthorizedValues
                    Else
                        .DataType = SelUIDataType.Nodes
                        .NodesReadParams = New SelUINodesReadParams
                        .NodesReadParams.Hierarchy = mCurrentHierarchy
                    End If
                    .Date = mCurrentDate

                Case SelUIViewType.Calendar
                    If mCurrentHierarchy.IsFlatList = False Then
                        .DataType = SelUIDataType.Nodes
                        .NodesReadParams = New SelUINodesReadParams
                        .NodesReadParams.Hierarchy = mCurrentHierarchy
                    Else
                        Return Nothing
                    End If
            End Select

        End With
        Return lReadParams

    End Function

#Region "Thread"
    ''' <summary>
    ''' The base runs first, then listeners learn that loading has ended.
    ''' </summary>
    Protected Overrides Sub OnThreadFinished()
        MyBase.OnThreadFinished()
        RaiseEvent LoadingValuesCompleted()
    End Sub

    Protected Overrides Sub OnThreadStarted()
        MyBase.OnThreadStarted()
    End Sub
#End Region '"Thread"

#Region "Read child nodes"
    ''' <summary>
    ''' Always uses mCurrentHierarchy as it is when this runs on the worker thread.
    ''' </summary>
    Private Function GetDataReadParamsForChildNodesRead(ByVal pParentNode As SelUITreeNode) As SelUIDataReadParams
        Dim lReadParams As New SelUIDataReadParams
        lReadParams.DataType = SelUIDataType.Nodes
        lReadParams.NodesReadParams = New SelUINodesReadParams
        lReadParams.NodesReadParams.Hierarchy = mCurrentHierarchy
        lReadParams.NodesReadParams.ParentNode = pParentNode
        Return lReadParams
    End Function
#End Region

#Region "get Values"
    ''' <summary>
    '''   get nodes for hierarchy tree
    ''' </summary>
    ''' <param name="pReadParams">pReadParams</param>
    ''' <param name="pDate">pDate</param>
    ''' <returns>SelUITreeNodes</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetNodes(ByVal pReadParams As SelUINodesReadParams, pDate As Date) As SelUITreeNodes
        ' Returns Nothing when hierarchies are not used or the source cannot deliver nodes. The
        ' context's source is used only when it reports third-party support; otherwise the default
        ' source is used. Results are read back from a property of the source right after each
        ' load, so each load and its read must stay paired. Only the root load is wrapped in the
        ' long-fetch notifications.
        GetNodes = Nothing

        If Context.SelectionObject.HierMultiplicity = SELTMultiplicity.EmptyValue Then Return Nothing

        If Context.ValueSource.SupportsHierNodes = SELTSupport.SELTDoesNotSupport Then Return Nothing
        Dim lNodes As SelUITreeNodes
        Dim lValueSource As ISelGetMetaData

        If Me.Context.ValueSource.SupportsHierNodes = SELTSupport.SELTUseThirdParSup Then
            lValueSource = Me.Context.ValueSource
        Else
            lValueSource = SELUIUtil.DefaultValueSource
        End If

        Dim lParentNode As ISelHierNodeValue
        If pReadParams.ParentNode Is Nothing Then
            OnLongFetchInitiated()
            lValueSource.LoadHierNodes(Me.Context.SelectionObject, pReadParams.Hierarchy.FullHierarchy, Nothing,
                                    False, True)
            OnLongFetchCompleted()
            lNodes = CreateTreeNodes(lValueSource.HierNodeValues)
        Else
            ' The parent's Tag must be an ISelHierNodeValue. LoadChildNodes fills that node's
            ' Children, which are then wrapped as tree nodes.
            lParentNode = pReadParams.ParentNode.Tag
            lValueSource.LoadChildNodes(Context.SelectionObject, lParentNode, Nothing, pReadParams.Hierarchy.FullHierarchy)
            lNodes = CreateTreeNodes(lParentNode.Children)
        End If
        Return lNodes
    End Function

    ''' <summary>
    '''   get selection value of current node for table
    ''' </summary>
    ''' <param name="pReadParams">pReadParams</param>
    ''' <param name="pDate">pDate</param>
    ''' <returns>SelUITableRows</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetValues(ByVal pReadParams As SelUIValuesReadParams, pDate As Date) As SelUITableRows

        ' Returns Nothing when values are not allowed or not supported. Values are loaded with the
        ' selection object's own conditions and attributes, not anything in pReadParams.
        GetValues = Nothing

        If mContext.SelectionObject.AllowValues = False Then Return Nothing

        If mContext.ValueSource.SupportsValues = SELTSupport.SELTDoesNotSupport Then Return Nothing

        Dim lValueSource As ISelGetMetaData

        If Me.Context.ValueSource.SupportsValues = SELTSupport.SELTUseThirdParSup Then
            lValueSource = Me.Context.ValueSource
        Else
            lValueSource = SELUIUtil.DefaultValueSource
        End If
        OnLongFetchInitiated()
        lValueSource.LoadValues(Context.SelectionObject, Context.SelectionObject.SelectionConditions, Context.SelectionObject.Attributes, True)
        OnLongFetchCompleted()
        Return CreateTableRows(lValueSource.Values)

    End Function

#Region "Search"

    ''' <summary>
    '''   get search tagets for table
    ''' </summary>
    ''' <param name="pReadParams">pReadParams</param>
    ''' <param name="pDate">pDate</param>
    ''' <returns>SelUITableRows</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetSearchValues(ByVal pReadParams As SelUISearchReadParams, ByVal pDate As Date) As SelUITableRows

        ' Returns empty rows rather than Nothing when search is unsupported. Source selection
        ' follows the same third-party rule as GetValues.
        Dim lSearchResult As New SelUITableRows
        Dim lValueSource As ISelGetMetaData
        Select Case Context.ValueSource.SupportsSearch
            Case SELTSupport.SELTDoesNotSupport
                Return lSearchResult
            Case SELTSupport.SELTUseThirdParSup
                lValueSource = mContext.ValueSource
            Case Else
                lValueSource = SELUIUtil.DefaultValueSource
        End Select

        If Me.CurrentHierarchy.IsFlatList Then
            OnLongFetchInitiated()
            ' Uses the controller's current conditions and hierarchy at load time, not the ones
            ' stored in pReadParams.
            lValueSource.LoadSearchResults(mContext.SelectionObject, CurrentSearchConditions, mContext.SelectionObject.Attributes, True)
            OnLongFetchCompleted()
            lSearchResult = CreateTableRows(lValueSource.SearchResults)
        Else
            OnLongFetchInitiated()
            lValueSource.LoadHierSearchResults(mContext.SelectionObject, CurrentSearchConditions, mContext.SelectionObject.Attributes, mCurrentHierarchy.FullHierarchy)
            OnLongFetchCompleted()
            ' Hierarchy search hits are flagged as hierarchy nodes in the rows.
            lSearchResult = CreateTableRows(lValueSource.HierSearchResults, True)
        End If
        Return lSearchResult
    End Function

#End Region '"Search"

#End Region '"get Values"

#Region "Create Data and UI Classes"
    ''' <summary>
    ''' Nothing gives an empty collection. Each value is wrapped together with the characteristic,
    ''' the node flag and the execution mode.
    ''' </summary>
    Private Function CreateTableRows(ByVal pValues As ISelSelectionValues, Optional ByVal iIsHierNode As Boolean = False) As SelUITableRows

        Dim lResult As New SelUITableRows
        If pValues IsNot Nothing Then
            Dim i As Integer
            For i = 0 To (pValues.Count - 1)
                Dim lValue As ISelSelectionValue = pValues(i)
                lResult.Add(New SelUITableRow(lValue, Characteristic, iIsHierNode, Context.ExecutionMode))
            Next i
        End If
        Return lResult

    End Function

    ''' <summary>
    ''' A Nothing collection leaves lSize at 0, so the loop is skipped and the result is empty.
    ''' </summary>
    Private Function CreateTreeNodes(ByVal pNodes As ISelHierNodeValues) As SelUITreeNodes

        Dim i As Integer
        Dim lSize As Integer = 0
        Dim lResult As New SelUITreeNodes
        If pNodes IsNot Nothing Then
            lSize = pNodes.Count()
        End If
        For i = 0 To (lSize - 1)
            Dim lNode As ISelHierNodeValue = pNodes(i)
            lResult.Add(New SelUITreeNode(lNode))
        Next i
        Return lResult

    End Function

    ''' <summary>
    ''' Turns a row, node or calendar tag into a full selected value, and returns Nothing for a
    ''' Nothing tag or any other type. While a variable hierarchy is active, values carry the stored
    ''' variable hierarchy selection, or one built from the current hierarchy if none is stored.
    ''' Otherwise they carry the current full hierarchy.
    ''' </summary>
    Private Function CreateSelectionRowFromTag(ByVal pTag As Object) As ISelFullSelectedValue
        If pTag Is Nothing Then
            Return Nothing
        ElseIf TypeOf pTag Is ISelSelectionValue Then
            If VariableHierarchyActive Then
                Dim hierVal As ISelFullSelectedValue = mCurrentVarHierSelection
                If hierVal Is Nothing Then
                    hierVal = SELUIUtil.ToHierarchySelectionValue(CurrentHierarchy.FullHierarchy, Context.SelectionObject, False)
                End If
                Return SELConvert.ToSelectedValue(CType(pTag, ISelSelectionValue), hierVal, mContext.SelectionObject)
            Else
                Return SELConvert.ToSelectedValue(CType(pTag, ISelSelectionValue), mCurrentHierarchy.FullHierarchy, mContext.SelectionObject)
            End If
        ElseIf TypeOf pTag Is ISelHierNodeValue Then
            If VariableHierarchyActive Then
                Dim hierVal As ISelFullSelectedValue = mCurrentVarHierSelection
                If hierVal Is Nothing Then
                    hierVal = SELUIUtil.ToHierarchySelectionValue(CurrentHierarchy.FullHierarchy, Context.SelectionObject, False)
                End If
                Return SELConvert.ToSelectedValue(CType(pTag, ISelHierNodeValue), hierVal, mContext.SelectionObject)
            Else
                Return SELConvert.ToSelectedValue(CType(pTag, ISelHierNodeValue), mCurrentHierarchy.FullHierarchy, mContext.SelectionObject)
            End If
        ElseIf TypeOf pTag Is Date Then
            Dim originalCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            ' The thread culture is switched to en-US only for the date conversion and restored
            ' right after, so the rest of the thread keeps its own culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Dim myDateValue As ISelFullSelectedValue = SELUIUtil.ConvertFromInternalToExternal(mContext.SelectionObject.TechName, CType(pTag, Date).ToString("yyyyMMdd"), mContext.ValueSource)
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture
            Return myDateValue
        Else
            Return Nothing
        End If

    End Function
#End Region '"Create Data and UI Classes"

    ''' <summary>
    ''' Only forwards to the base. FetchData calls it from the worker thread.
    ''' </summary>
    Protected Overrides Sub GetDataAndNotifyUIIfNeeded(ByVal pReadParams As SelUIDataReadParams)
        MyBase.GetDataAndNotifyUIIfNeeded(pReadParams)
    End Sub

#End Region

#Region "Variable Hierarchy"


    ''' <summary>
    ''' Dates apply only to hierarchies, never to the flat list.
    ''' </summary>
    Public ReadOnly Property DateEnabled() As Boolean
        Get
            If mCurrentHierarchy.IsFlatList() Then
                Return False
            Else
                Return True
            End If

        End Get
    End Property

    Public ReadOnly Property VariableHierarchyEnabled() As Boolean
        Get
            ' A variable hierarchy needs a real hierarchy, variables allowed, and no hierarchy
            ' fixed as active on the selection object.
            If (Not mCurrentHierarchy.IsFlatList() AndAlso Context.SelectionObject.AllowVariables() AndAlso Not Context.SelectionObject.IsHierarchyActive()) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' VarHierStateChanged is raised only when the value actually changes. The flag decides how
    ''' CreateSelectionRowFromTag and IsVarHierSameAsActiveHier treat the hierarchy.
    ''' </summary>
    Public Property VariableHierarchyActive() As Boolean
        Get
            Return mVarHierIsActive
        End Get

        Set(ByVal Value As Boolean)
            If mVarHierIsActive <> Value Then
                mVarHierIsActive = Value
                RaiseEvent VarHierStateChanged()
            End If
        End Set
    End Property

#End Region

#Region "Direct Input"
    ''' <summary>
    ''' Direct input is the opposite of DateEnabled: it is available only for the flat list.
    ''' </summary>
    Public ReadOnly Property DirectInputEnabled() As Boolean
        Get
            If mCurrentHierarchy.IsFlatList() Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property
    Public ReadOnly Property DateVisible() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Public Overrides Methods"
    ''' <summary>
    ''' Order matters. mCharacteristic must be set before CreateSearchAttributes, which reads
    ''' Characteristic. CreateHierarchies must run before any property or read that uses
    ''' mCurrentHierarchy. The search slots stay Nothing until CurrentSearchAttributes is assigned.
    ''' </summary>
    Protected Overrides Sub CreateFromContext()
        mCharacteristic = mContext.SelectionObject
        mSearchIsActive = False
        mCurrentDate = Date.Today
        CreateViews()
        CreateHierarchies()
        CreateAttributes()
        CreateSearchAttributes()
    End Sub

#End Region
End Class
