Imports com.sap.bi.et.selector.api
Imports System.Threading
''' <summary>A Value Selector Dialog to display a list of values for a attribute</summary>
''' <version>2007.09.20</version>
Partial Public Class SelUIDialog
    Implements Api.ISelSelector

    ''' <summary>
    ''' One form instance serves every ShowSelector call for this selector; only its Controller is
    ''' replaced, once per context change.
    ''' </summary>
    Private mDialogForm As New SelUIDialogForm
    Private mContext As Api.ISelContext

    ''' <summary>
    ''' Selections handed in by the caller. They are pushed into each new context, and reading
    ''' Selections overwrites them with what the form returned.
    ''' </summary>
    Private mPreSelections As ISelFullSelectedValues

    ' this property is not relevant for this implementation
    Private pIsEditable As Boolean = False
    Private mDefaultValueSource As Api.SelGetMetaData

    Private pValidateUserEntries As Boolean

    ''' <summary>
    ''' Shared, so the setting applies to every SelUIDialog in the process, not per instance.
    ''' </summary>
    Private Shared isNonExistingMasterDataValuesSupported As Boolean

    Private Sub RaiseContextNeeded()
        ' OrElse keeps the metadata check off a missing context. The DirectCast requires the
        ' selection object to be an ISelAttribute. The cache is cleared before the event so the
        ' handler's new context loads fresh data.
        If (Me.mContext Is Nothing) OrElse (Not DirectCast(Me.mContext.SelectionObject, ISelAttribute).MetaDataLoaded) Then
            ClearAllCache()
            RaiseEvent ContextNeeded(Me)
        End If
    End Sub

    Private Sub ClearAllCache()
        Api.SELDataCache.ClearCache()
    End Sub

#Region " implement ISelSelector "

    ''' <summary>Initialisation of the selectorcontext with all needed meta data for filling the dialogs form.</summary>
    ''' <value>is assigned by the value selector when filling the <code>SelectorContext</code> parameter of the  <paramref name="Attribute" /> object.</value>
    ''' <remarks>This is the standard pattern to implement a value selector.
    '''   <example>An Example Value Selector triggered by a property grid for value input</example>
    ''' </remarks>
    ''' <example>An Example Value Selector triggered by a property grid for value input
    ''' <code>Title	        : MyAttribute.Title = MyValueSelector.SelectorText
    ''' MultiValues     : MyAttribut.RangeMultiplicity = MyValueSeldctor.RangeMultiplicity
    ''' DefaultValues   : MyAttribute.Selector.Selections = MyValueSelector.Selections 
    ''' Description     : MyAttribute.Description = MyValueSelector.AttributeDescription
    ''' </code>
    ''' </example>
    ''' <seealso cref="T:com.sap.bi.et.selector.api.ISelSelector"></seealso>
    Private Property Context() As Api.ISelContext
        Get
            Return mContext
        End Get
        Set(ByVal Value As Api.ISelContext)
            'when a new context is set, clear all selections, previous with new context can not be guaranteed to work
            If Value Is Me.mContext Then
                Return
            Else
                ChangeContext(Value)
                Return
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backend RFC metadata source, used whenever the report's own value source answers
    ''' OKNotAllLoaded or cannot supply settings.
    ''' </summary>
    Public Sub New()
        ' this selector can be used for all values and variables of all parameters
        mDefaultValueSource = New Api.SelGetMetaData(New Api.SelRfcInterface)

    End Sub

    Private Sub OnGuiUnhandledException(ByVal iSender As Object, _
                                        ByVal iEventArgs As System.Threading.ThreadExceptionEventArgs)
        HandleUnhandledException(iEventArgs.Exception)
    End Sub

    Private Sub HandleUnhandledException(ByVal iException As Exception)
        SELErrorHandler.LogError("SElUIDialog", "HandleUnhandledException", iException.StackTrace)
        ' Only the stack trace is logged. A ThreadAbortException is cancelled so the thread keeps
        ' running; every other exception is thrown again.
        If TypeOf iException Is System.Threading.ThreadAbortException Then
            System.Threading.Thread.ResetAbort()
        Else
            Throw iException
        End If
    End Sub

    Private Sub OnAppDomainUnhandledException(ByVal iSender As Object, _
                                              ByVal iEventArgs As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed as Object, so the CType assumes it is an Exception.
        HandleUnhandledException(CType(iEventArgs.ExceptionObject, Exception))
    End Sub

    Private Sub ChangeSelections()
        If mContext Is Nothing Then
            Return
        End If
        ' A Nothing pre-selection replaces the context's selections with Nothing;
        ' ChangeCollapseMode treats that as having no selections.
        If mContext.Selections IsNot mPreSelections Then
            mContext.Selections = mPreSelections
        End If
        ChangeCollapseMode(mContext)
    End Sub

    ''' <summary>
    ''' fill sucessfully parameters to object
    ''' this also corrects values of not set values and homogenizes between different values</summary>
    ''' <param name="cContext"></param>
    ''' <remarks></remarks>
    Private Sub FillContextFromOptions(ByVal cContext As ISelContext)
        If cContext Is Nothing Then
            Return
        End If

        ' OK means the report source supplied everything. OKNotAllLoaded lets the default source
        ' fill in the rest. Any other result tries no second source.
        Select Case cContext.ValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
            Case Api.SELTProcessResult.OK
                ' everything above to SELTProcessResult.OKNotAllLoaded we process with the first source as no data will be gathered there later
            Case Api.SELTProcessResult.OKNotAllLoaded ' like dataprovider has no values but hierarchies
                mDefaultValueSource.LoadInfoObject(cContext.SelectionObject.TechName, cContext.SelectionObject)
        End Select

        ' Hierarchies are only loaded when the attribute allows hierarchy selection at all.
        If cContext.SelectionObject.HierMultiplicity > SELTMultiplicity.Undefined Then
            Select Case cContext.ValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
                Case Api.SELTProcessResult.OK
                    ' everything above to SELTProcessResult.OKNotAllLoaded we process with the first source as no data will be gathered there later
                Case Api.SELTProcessResult.OKNotAllLoaded ' like dataprovider without loaded variables
                    mDefaultValueSource.LoadHierarchies(cContext.SelectionObject.TechName, cContext.SelectionObject.Hierarchies)
            End Select
        End If

        ' Settings come from the report source on Yes and from the default source on No. Any other
        ' support value loads no settings.
        If cContext.ValueSource.SupportsSettings = Api.SELTSupport.Yes Then
            cContext.ValueSource.LoadSettings(cContext.SelectionObject)
        ElseIf cContext.ValueSource.SupportsSettings = Api.SELTSupport.No Then
            mDefaultValueSource.LoadSettings(cContext.SelectionObject)
        End If

        ' act on user settings:
        Api.SELConvert.SetUserReadMode(cContext.SelectionObject, cContext.SelectionObject.UserSetReadMode, cContext.ExecutionMode)

        ' correct wrong values
        If cContext.SelectionObject.IsHierarchyActive Then
            ' get highest supported hierarchy
            SelUIUtil.GetBestMatchedHierarchy(cContext.SelectionObject.ActiveHierarchy, cContext.SelectionObject.Hierarchies, cContext.ValueSource)
            ' NO active hierarchy? correct the flag
            If cContext.SelectionObject.ActiveHierarchy Is Nothing Then
                ' The best-match search may leave no active hierarchy. The flag is cleared so
                ' IsHierarchyActive is never left True without one.
                cContext.SelectionObject.IsHierarchyActive = False
            End If
        End If 'for changing values
    End Sub

    Private Sub ChangeCollapseMode(ByVal cContext As ISelContext)
        Dim lMultiplicity As SELTMultiplicity
        ' The first positive value, hierarchy or range multiplicity wins. Example: value 0,
        ' hierarchy Single, range Multiple gives Single. If all are 0 or less, the enum default is
        ' kept.
        If cContext.SelectionObject.ValueMultiplicity > 0 Then
            lMultiplicity = cContext.SelectionObject.ValueMultiplicity
        Else
            If cContext.SelectionObject.HierMultiplicity > 0 Then
                lMultiplicity = cContext.SelectionObject.HierMultiplicity
            Else
                If cContext.SelectionObject.RangeMultiplicity > 0 Then
                    lMultiplicity = cContext.SelectionObject.RangeMultiplicity
                End If
            End If
        End If


        ' RFC: make sure that for single actual selectios in the dialog form only a single choice
        'box is displayed. hope that this case can be determined at this point...
        If cContext.Selections IsNot Nothing AndAlso cContext.Selections.Count > 0 Then

            ' With existing selections, a single-choice list of values stays a list. Its
            ' selections are emptied unless the range multiplicity is also Single.
            If lMultiplicity = SELTMultiplicity.Single AndAlso cContext.SelectorType = SELTSelectorType.ListOfValues Then
                If cContext.SelectionObject.RangeMultiplicity <> SELTMultiplicity.Single Then
                    ' EMPTY FILTERS for exclude...
                    cContext.Selections.Clear()
                End If

                cContext.SelectorType = SELTSelectorType.ListOfValues
                cContext.AllowExpandCollapse = False
            Else
                ' Any other case with selections is forced to a tree view.
                cContext.SelectorType = SELTSelectorType.TreeView
                cContext.AllowExpandCollapse = False
            End If
        Else
            ' Without selections, only the single-choice list case is touched; otherwise the
            ' selector type is left as it was.
            If lMultiplicity = SELTMultiplicity.Single AndAlso cContext.SelectorType = SELTSelectorType.ListOfValues Then
                cContext.SelectorType = SELTSelectorType.ListOfValues
                cContext.AllowExpandCollapse = False
            End If
        End If
    End Sub

    ''' <summary>Must implement returning the selectorcontext which holds several values and classes.</summary>
    ''' <value>is the <see cref="Api.ISelContext" /> object which is used by the <code>SelectorControl</code> to fill
    ''' data to. All values and filters assigned by the control will be based upon the values and fields returned
    ''' by the <see cref="Api.ISelContext.SelectionObject"></see> of this value.</value>
    ''' <remarks>This property must be Read/Write because of the PropertyGrid Usage.</remarks>
    Public Property SelectorContext() As Api.ISelContext Implements Api.ISelSelector.SelectorContext
        Get
            Return mContext
        End Get
        Set(ByVal iValue As Api.ISelContext)
            Context = iValue
        End Set
    End Property

    ''' <summary>This property is not used for the ValueSelector. If iValue is true InfoObject is changeable and a key with descriptions can be returned otherwise only keys.</summary>
    ''' <value>Default Value is <code>False</code> </value>
    ''' <remarks>This property must be Read/Write because of the PropertyGrid Usage.</remarks>
    Public Property IsEditable() As Boolean Implements Api.ISelSelector.IsEditable
        Get
            Return pIsEditable
        End Get
        Set(ByVal iValue As Boolean)
            pIsEditable = iValue
        End Set
    End Property

    Public Property Selections() As Api.ISelFullSelectedValues Implements Api.ISelSelector.Selections
        Get
            ' Read from the form on every access, and the result becomes the new pre-selection.
            mPreSelections = SelUIUtil.ConvertSelections(Me.mDialogForm.ReturnSelection)
            Return mPreSelections
        End Get
        Set(ByVal iValue As Api.ISelFullSelectedValues)
            ' The same instance is ignored; a new one is pushed into the current context at once.
            If mPreSelections IsNot iValue Then
                mPreSelections = iValue
                ChangeSelections()
            End If
        End Set
    End Property

    Friend Property ValidateUserEntries() As Boolean
        Get
            Return pValidateUserEntries
        End Get
        Set(ByVal iValue As Boolean)
            pValidateUserEntries = iValue
        End Set
    End Property

#End Region

    ''' <summary>All Actions done when the UI is to be displayed to get the value. Serializes the Value Descriptions into the Context, creates the UI Form, fills it, displays it and gets the data entered by the user from the form.</summary>
    ''' <remarks>This function starts the processing. Depending on the result, the data to be selected mus
    '''      be already present in the context.
    '''   The filling of the UI works with ompare operatoion selcetions as well, but does not display usable data,; all 
    '''   dependencies get lost; it remains possible to add new compare lines.
    '''   The lots of the UI are filled with the structurs from LotAttributes</remarks>
    ''' <returns>Determines if the value selected by the user is ok (True) or cancel was pressed (False).</returns>
    Public Function ShowSelector() As Boolean Implements Api.ISelSelector.ShowSelector
        Dim lDialogResult As Boolean = False

        Try ' catch all possible Exceptions and avoid a terminating exception at all costs
            'Set Exception Handler
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnAppDomainUnhandledException
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf OnGuiUnhandledException

            ' A missing context is asked for first, so it can be read below. Without value help
            ' and without an active hierarchy the dialog is not shown and the result is False.
            RaiseContextNeeded()
            If DirectCast(Context.SelectionObject, ISelAttribute).AllowValueHelp Or Context.SelectionObject.IsHierarchyActive Then
                lDialogResult = GetUserSelection()
            End If

        Finally 'Remove Exception Handler

            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnAppDomainUnhandledException
            RemoveHandler System.Windows.Forms.Application.ThreadException, AddressOf OnGuiUnhandledException

        End Try


        Return lDialogResult
    End Function

    ''' <summary>
    ''' Shared flag, read and written for all instances.
    ''' </summary>
    Public Shared Property IsNonExisitngMasterDataValuesSupported() As Boolean
        Get
            Return isNonExistingMasterDataValuesSupported
        End Get
        Set(ByVal value As Boolean)
            isNonExistingMasterDataValuesSupported = value
        End Set
    End Property

#Region " ContextNeeded Event "

    Public Event ContextNeeded As Api.ISelSelector.ContextNeededEventHandler Implements Api.ISelSelector.ContextNeeded

    Public Event SelectionChanged As ISelSelector.SelectionChangedEventHandler Implements ISelSelector.SelectionChanged

#End Region

End Class
