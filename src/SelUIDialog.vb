Imports com.sap.bi.et.selector.api

''' <summary>
''' Selector that shows the filter-value dialog. Setting the context loads metadata, hierarchies and
''' settings, then applies the pre-selections and the selector type.
''' </summary>
Public Class SelUIDialog
    Implements ISelSelector
    ' is only used for backward compatibility
    Public Shared Property IsNonExisitngMasterDataValuesSupported As Boolean
#Region "Members"
    Private mDialogForm As SelUIDialogForm = New SelUIDialogForm()
    ' the selector context
    Private mContext As ISelContext
    ' pre selections
    Private mPreSelections As ISelFullSelectedValues
    ' the selector editable flag
    Private pIsEditable As Boolean = False
    ' the default value source, when the current one does not work
    Private mDefaultValueSource As ISelDataProvider = New SelGetMetaData(New SelRfcInterface())
    ' Validate User Entries
    Private pValidateUserEntries As Boolean
#End Region

#Region "Events"
    Public Event ContextNeeded As ISelSelector.ContextNeededEventHandler Implements ISelSelector.ContextNeeded
    Public Event SelectionChanged As ISelSelector.SelectionChangedEventHandler Implements ISelSelector.SelectionChanged
#End Region

#Region "Private Functions"

    Private Function GetUserSelection() As Boolean
        Dim lResult As Boolean
        RaiseContextNeeded()
        ' The ContextNeeded handler must have set a context when none existed, because mContext is
        ' dereferenced here.
        mDialogForm.InitialDataDisplay(SelUIUtil.ConvertSelections(mContext.Selections, Context.SelectionObject))
        If mDialogForm.ShowDialog() = DialogResult.OK Then
            lResult = True
        Else
            lResult = False
        End If
        Return lResult
    End Function

    Private Sub RaiseContextNeeded()
        ' The cache is cleared before the event, so the handler loads fresh metadata.
        If mContext Is Nothing OrElse Not mContext.SelectionObject.MetaDataLoaded Then
            ClearAllCache()
            RaiseEvent ContextNeeded(Me)
        End If
    End Sub

    Private Sub ClearAllCache()
        SELDataCache.ClearCache()
    End Sub

    Private Property Context() As ISelContext
        Get
            Return mContext
        End Get
        Set(ByVal iValue As ISelContext)
            If Not (iValue Is mContext) Then
                ChangeContext(iValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hand over event to register Unhandled gui exception and log them
    ''' </summary>
    ''' <param name="iSender"></param>
    ''' <param name="iEventArgs"></param>
    ''' <remarks></remarks>
    Private Sub OnGuiUnhandledException(iSender As Object, iEventArgs As System.Threading.ThreadExceptionEventArgs)
        Me.HandleUnhandledException(iEventArgs.Exception)
    End Sub

    Private Shadows Sub HandleUnhandledException(ByVal iException As Exception)
        SELErrorHandler.LogError("SElUIDialog", "HandleUnhandledException", iException.StackTrace)
        ' A ThreadAbortException is cancelled so the thread keeps running. Every other exception
        ' is rethrown after its stack trace is logged.
        If TypeOf (iException) Is Threading.ThreadAbortException Then
            System.Threading.Thread.ResetAbort()
        Else
            Throw iException
        End If

    End Sub

    ''' <summary>
    ''' Hand over event to register Unhandled exception and log them
    ''' </summary>
    ''' <param name="iSender"></param>
    ''' <param name="iEventArgs"></param>
    Private Sub OnAppDomainUnhandledException(ByVal iSender As System.Object, ByVal iEventArgs As System.UnhandledExceptionEventArgs)
        Me.HandleUnhandledException(CType(iEventArgs.ExceptionObject, Exception))
    End Sub

    Private Sub ChangeContext(ByVal pNewContext As ISelContext)
        mContext = pNewContext
        ' The cache is cleared before loading, so data cached for the previous context is not
        ' reused.
        ClearAllCache()
        FillContextFromOptions(mContext)
        ChangeSelections()
        ' The controller is created last, so it receives a context that already has its settings
        ' and selector type.
        Dim lController As New SelUIDialogController(mContext)
        Me.mDialogForm.Controller = lController

    End Sub

    Private Sub ChangeSelections()
        If mContext IsNot Nothing Then
            ' This is a reference comparison, so an equal but distinct selections object is still
            ' assigned.
            If Not (mContext.Selections Is mPreSelections) Then
                mContext.Selections = mPreSelections
            End If
            ChangeCollapseMode(mContext)
        End If
    End Sub

    Private Sub FillContextFromOptions(ByVal cContext As ISelContext)
        If cContext IsNot Nothing Then
            Dim lRes As SELTProcessResult
            lRes = cContext.ValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
            If lRes <> 0 Then
                If lRes = SELTProcessResult.ResultWithWarning Then
                    mDefaultValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
                End If
            End If
            ' Hierarchies are fetched only when the object allows hierarchy selections.
            If cContext.SelectionObject.HierMultiplicity > 0 Then
                lRes = cContext.ValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
                If lRes <> 0 Then
                    If lRes = SELTProcessResult.ResultWithWarning Then
                        mDefaultValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
                    End If
                End If
            End If
            ' Support levels other than Full and No load no settings at all.
            If cContext.ValueSource.SupportsSettings = SELTSupport.Full Then
                cContext.ValueSource.LoadSettings(cContext.SelectionObject)
            ElseIf cContext.ValueSource.SupportsSettings = SELTSupport.No Then
                mDefaultValueSource.LoadSettings(cContext.SelectionObject)
            End If
            'The default read mode is now set in a way, that it is derived from all settings - default values and flags
            'SetUserReadMode corrected (SL and UI have to consider themselves as GUI in this case) -> ExecutionMode
            SELConvert.SetUserReadMode(cContext.SelectionObject, cContext.SelectionObject.UserSetReadMode, cContext.ExecutionMode)
            'if the info object is defined as a base hierarchy or if hierarchies are activated via settings
            If cContext.SelectionObject.IsHierarchyActive Then
                SelUIUtil.GetBestMatchedHierarchy(cContext.SelectionObject.ActiveHierarchy, cContext.SelectionObject.Hierarchies, cContext.ValueSource)
                ' When no hierarchy matches, hierarchy mode is switched off. ShowSelector then
                ' opens the dialog only if AllowValueHelp is set.
                If cContext.SelectionObject.ActiveHierarchy Is Nothing Then
                    cContext.SelectionObject.IsHierarchyActive = False
                End If
            End If
        End If
    End Sub

    Private Sub ChangeCollapseMode(ByVal cContext As ISelContext)
        ' Priority is value, then hierarchy, then range multiplicity. If none is above zero,
        ' lMultiplicity keeps the enum's zero value.
        Dim lMultiplicity As SELTMultiplicity
        If cContext.SelectionObject.ValueMultiplicity > 0 Then
            lMultiplicity = cContext.SelectionObject.ValueMultiplicity
        ElseIf cContext.SelectionObject.HierMultiplicity > 0 Then
            lMultiplicity = cContext.SelectionObject.HierMultiplicity
        ElseIf cContext.SelectionObject.RangeMultiplicity > 0 Then
            lMultiplicity = cContext.SelectionObject.RangeMultiplicity
        End If
        If cContext.Selections IsNot Nothing AndAlso cContext.Selections.Count > 0 Then
            ' With existing selections, a single-value single list keeps its selections only when
            ' range multiplicity is also single. Every other combination becomes a multiple list.
            ' Expand/collapse is always turned off.
            If (lMultiplicity = SELTMultiplicity.Single_Value) AndAlso (cContext.SelectorType = SELTSelectorType.SingleList) Then
                If Not (cContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.Single_Value) Then
                    cContext.Selections.Clear()
                End If
                cContext.SelectorType = SELTSelectorType.SingleList
                cContext.AllowExpandCollapse = False
            Else
                cContext.SelectorType = SELTSelectorType.MultipleList
                cContext.AllowExpandCollapse = False
            End If
        Else
            ' With no selections, only the single-value single-list case is touched. Otherwise
            ' SelectorType and AllowExpandCollapse keep their current values.
            If (lMultiplicity = SELTMultiplicity.Single_Value) AndAlso (cContext.SelectorType = SELTSelectorType.SingleList) Then
                cContext.SelectorType = SELTSelectorType.SingleList
                cContext.AllowExpandCollapse = False
            End If
        End If
    End Sub


#End Region

#Region "ISelSelector"
    ' current context from the outside

    Public Property SelectorContext() As ISelContext Implements ISelSelector.SelectorContext
        Get
            Return mContext
        End Get
        Set(ByVal iValue As ISelContext)
            If Not (iValue Is mContext) Then
                ChangeContext(iValue)
            End If
        End Set
    End Property

    Public Property IsEditable() As Boolean Implements ISelSelector.IsEditable
        Get
            Return pIsEditable
        End Get
        Set(ByVal iValue As Boolean)
            pIsEditable = iValue
        End Set
    End Property

    Public Property Selections() As ISelFullSelectedValues Implements ISelSelector.Selections
        Get
            ' Each read rebuilds the result from the form and replaces mPreSelections. Assigning
            ' the returned object back to the setter therefore does nothing.
            mPreSelections = SelUIUtil.ConvertSelections(mDialogForm.ReturnSelection)
            Return mPreSelections
        End Get
        Set(ByVal iValue As ISelFullSelectedValues)
            If Not (iValue Is mPreSelections) Then
                mPreSelections = iValue
                ChangeSelections()
            End If
        End Set
    End Property

    Friend Property ValidateUserEntries() As Boolean Implements ISelSelector.ValidateUserEntries
        Get
            Return pValidateUserEntries
        End Get
        Set(ByVal iValue As Boolean)
            pValidateUserEntries = iValue
        End Set
    End Property


    Public Function ShowSelector() As Boolean Implements ISelSelector.ShowSelector
        Dim lAnswer As Boolean = False

        Try
            ' The handlers are attached only while the dialog runs, and Finally removes them even
            ' when an exception occurs.
            AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf OnAppDomainUnhandledException
            AddHandler Application.ThreadException, AddressOf OnGuiUnhandledException

            ' If neither value help nor a hierarchy is available, no dialog opens and False is
            ' returned.
            If Me.Context.SelectionObject.AllowValueHelp Or Me.Context.SelectionObject.IsHierarchyActive Then
                lAnswer = Me.GetUserSelection
            End If
        Finally
            RemoveHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf OnAppDomainUnhandledException
            RemoveHandler Application.ThreadException, AddressOf OnGuiUnhandledException

        End Try
        Return lAnswer
    End Function

#End Region

End Class
