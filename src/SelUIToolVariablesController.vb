' Drives the variables part of a selector tool: it decides which variable kinds the selection
' object allows, loads the matching variables from a value source and turns the rows a user picks
' back into selection items. The base controller calls CreateFromContext,
' GetDataReadParamsForCurrentState, GetData and NotifyUIWithDataIfNeeded. The read parameters
' describe the current variable kind and single or multiple input, GetData fetches and wraps the
' rows, and VariablesLoaded hands them to the UI. Setting CurrentVariableType to a new kind calls
' UpdateData so the list reloads. The hierarchy list and default hierarchy value built in
' CreateHierarchies supply the hierarchy used when node variables are converted into selections.
Imports Sel=com.sap.bi.et.selector.api
   '*****************************************************************************************************************************
   
   '*
   '* Class SelUIToolVariablesController
   '*
   '****************************************************************************************************************************
Class SelUIToolVariablesController
       Inherits SelUIToolControllerBase

       ''' <summary>
       ''' Raised from NotifyUIWithDataIfNeeded with one row per filtered variable, and only for
       ''' cache entries of the Variables data type that carry a result.
       ''' </summary>
       Public Event VariablesLoaded(ByVal pValues As SelUITableRows)

#Region "Instance Members"
       ''' <summary>
       ''' Variable kinds the UI may offer. CreateVariableTypes resizes this to two slots: slot 0
       ''' holds the starting kind, and slot 1 is set only for characteristic values when
       ''' hierarchies are allowed.
       ''' </summary>
       Private pAllowedVariableTypes(2) As SELUIVariableType

       '------------------------------------------------------------------------------
       '----------------------- Members of Interface ITool ---------------------------
       Private pCurrentVariableType As SELUIVariableType
       ''' <summary>
       ''' Source that loads and holds variables. It is set in CreateFromContext only when the
       ''' selection object allows variables and the context's source does not answer No, so
       ''' otherwise it stays Nothing.
       ''' </summary>
       Private pValueSource As Sel.ISelGetMetaData

       'these selections are parameter objects for variables toolbar
       Private pCurrentVarHierSelection As Sel.ISelFullSelectedValue
       '------------------------------------------------------------------------------

       'These objects will be re-created on demand
       'They represent hierarchies metadata
       Private pHierarchies As SelUIHierarchies

       ''' <summary>
       ''' Hierarchy value derived in CreateHierarchies from the active, presentation or first
       ''' listed hierarchy. It stays Nothing if no hierarchy could be listed.
       ''' </summary>
       Private pDefaultHierarchyValue As Sel.ISelFullSelectedValue

#End Region

#Region "Instance Constructor"
       Public Sub New(ByVal pTool As SelUITool, ByVal pContext As Sel.ISelContext)
           MyBase.New(pTool, pContext)
           ' Runs after the base constructor because CreateVariableTypes reads the selection
           ' object through mContext, which comes from the base class.
           CreateVariableTypes()
       End Sub
#End Region

#Region "Private Methods"

#Region "Overrides"
       ''' <summary>
       ''' Picks the value source from its SupportsVariables answer. Yes uses the context's own
       ''' source, No leaves variables off entirely, and any other answer falls back to
       ''' SelUIUtil.DefaultValueSource. Hierarchies are built only when a source was chosen.
       ''' </summary>
       Protected Overrides Sub CreateFromContext()
           If mContext.SelectionObject.AllowVariables Then
               If mContext.ValueSource.SupportsVariables <> Sel.SELTSupport.SELTSupportNo Then
                   If mContext.ValueSource.SupportsVariables = Sel.SELTSupport.SELTSupportYes Then
                       pValueSource = mContext.ValueSource
                   Else
                       pValueSource = SelUIUtil.DefaultValueSource()
                   End If
                   CreateHierarchies()
               End If
           End If
       End Sub

       ''' <summary>
       ''' Keeps the read parameters on the entry so it can be matched later. Only the Variables
       ''' data type gets a table result; for any other type the entry is returned with no result.
       ''' </summary>
       Protected Overrides Function GetData(ByVal pReadParams As SelUIDataReadParams) As SelUICacheEntry
           Dim lCacheEntry As New SelUICacheEntry
           lCacheEntry.DataReadParams = pReadParams


           Select Case pReadParams.DataType
               Case SelUIDataType.Variables
                   lCacheEntry.TableDataResult = GetVariables(pReadParams.VariablesReadParams)
           End Select

           Return lCacheEntry
       End Function

       ''' <summary>
       ''' Describes the current state as a Variables request. The UI kind is mapped to the API
       ''' kind, and AllowMultiSelection picks multiple or single user input, so changing either
       ''' gives different read parameters.
       ''' </summary>
       Protected Overrides Function GetDataReadParamsForCurrentState() As SelUIDataReadParams
           Dim lReadParams As New SelUIDataReadParams
           With lReadParams
               .DataType = SelUIDataType.Variables

               Dim lVarReadParams As New SelUIVariablesReadParams
               .VariablesReadParams = lVarReadParams

               lVarReadParams.VarType = FromUIVariableType(CurrentVariableType)
               If AllowMultiSelection Then
                   lVarReadParams.VarSelType = Sel.SELTParameterSelection.SELTUserInputMultipleIS
               Else
                   lVarReadParams.VarSelType = Sel.SELTParameterSelection.SELTUserInputSingleIS
               End If

           End With

           Return lReadParams
       End Function

       ''' <summary>
       ''' Skips entries that have no table result or are of another data type. lIsNewEntry is not
       ''' consulted, so cached and freshly read entries notify the same way.
       ''' </summary>
       Protected Overrides Sub NotifyUIWithDataIfNeeded(ByVal lCacheEntry As SelUICacheEntry, ByVal lIsNewEntry As Boolean)
           If Not lCacheEntry.TableDataResult Is Nothing AndAlso _
              lCacheEntry.DataReadParams.DataType = SelUIDataType.Variables Then
               RaiseEvent VariablesLoaded(lCacheEntry.TableDataResult)
           End If

       End Sub

#End Region

       ''' <summary>
       ''' Maps each UI kind one to one onto an API kind. Any unlisted value falls back to flat
       ''' hierarchies, the same default that VariableTypeForCreation uses.
       ''' </summary>
       Private Function FromUIVariableType(ByVal iVariableType As SELUIVariableType) As Sel.SELTVariableType
           Select Case iVariableType
               Case SELUIVariableType.FlatVariables
                   Return Sel.SELTVariableType.SELTVariableTypeFlatHierarchies

               Case SELUIVariableType.HierNodeVariables
                   Return Sel.SELTVariableType.SELTVariableTypeHierarchyNode

               Case SELUIVariableType.HierarchyVariables
                   Return Sel.SELTVariableType.SELTVariableTypeHierarchies

               Case SELUIVariableType.TextVariables
                   Return Sel.SELTVariableType.SELTVariableTypeTexts

               Case SELUIVariableType.FormulaVariables
                   Return Sel.SELTVariableType.SELTVariableTypeFormulas
               Case Else    'default
                   Return Sel.SELTVariableType.SELTVariableTypeFlatHierarchies
           End Select
       End Function
       Private Sub CreateVariableTypes()
           ' ReDim without Preserve replaces the three-slot array from the field declaration with
           ' a fresh two-slot one.
           ReDim pAllowedVariableTypes(1)
           Select Case mContext.SelectionObject.VariableType
               Case Sel.SELTVariableType.SELTVariableTypeFlatHierarchies
                   pAllowedVariableTypes(0) = SELUIVariableType.FlatVariables

               Case Sel.SELTVariableType.SELTVariableTypeCharacteristicValues
                   pAllowedVariableTypes(0) = SELUIVariableType.FlatVariables
                   If mContext.SelectionObject.AllowHierarchies Then
                       pAllowedVariableTypes(1) = SELUIVariableType.HierNodeVariables
                   End If

               Case Sel.SELTVariableType.SELTVariableTypeHierarchies
                   pAllowedVariableTypes(0) = SELUIVariableType.HierarchyVariables

               Case Sel.SELTVariableType.SELTVariableTypeHierarchyNode
                   If mContext.SelectionObject.AllowHierarchies Then
                       pAllowedVariableTypes(0) = SELUIVariableType.HierNodeVariables
                   End If

               Case Sel.SELTVariableType.SELTVariableTypeTexts
                   pAllowedVariableTypes(0) = SELUIVariableType.TextVariables

               Case Sel.SELTVariableType.SELTVariableTypeFormulas
                   pAllowedVariableTypes(0) = SELUIVariableType.FormulaVariables

               Case Else
                   pAllowedVariableTypes(0) = SELUIVariableType.FlatVariables          'default for selector

           End Select
           ' The first allowed kind becomes the starting kind. For example, characteristic values
           ' with hierarchies allowed give FlatVariables, and node variables remain as the
           ' alternative in slot 1.
           pCurrentVariableType = pAllowedVariableTypes(0)
       End Sub
#Region "Create Hierarchies"
       ''' <summary>
       ''' With an active hierarchy, the list holds only that hierarchy and it becomes the default.
       ''' Otherwise the list starts with a flat-list entry, then adds each of the selection
       ''' object's hierarchies when HierMultiplicity is above zero, and the default is chosen from
       ''' that list.
       ''' </summary>
       Private Sub CreateHierarchies()
           pHierarchies = New SelUIHierarchies

           Dim lHier As Sel.ISelHierarchy
           Dim lFullHier As Sel.ISelHierarchy

           If mContext.SelectionObject.IsHierarchyActive Then
               'This is only for Variables selection components
               SelUIUtil.GetBestMatchedHierarchy(mContext.SelectionObject.ActiveHierarchy, mContext.SelectionObject.Hierarchies, mContext.ValueSource)
               pHierarchies.Add(CreateHierarchy(mContext.SelectionObject.ActiveHierarchy))
               pDefaultHierarchyValue = SelUIUtil.ToHierarchySelectionValue(mContext.SelectionObject.ActiveHierarchy, mContext.SelectionObject, False)
           Else
               pHierarchies.AddListHierarchy()
               If mContext.SelectionObject.HierMultiplicity > 0 Then
                   For Each lHier In mContext.SelectionObject.Hierarchies
                       pHierarchies.Add(CreateHierarchy(lHier))
                   Next
               End If
               ' The list is 1-based. Example: a flat entry plus two hierarchies gives Count 3
               ' with item 1 flat, so the presentation hierarchy is used if there is one, else
               ' item 2. With only the flat entry (Count 1), item 1's FullHierarchy is used.
               If pHierarchies.Count > 0 Then
                   'default selected hierarchy will be presentation hierarchy
                   If pHierarchies(1).IsFlatList AndAlso pHierarchies.Count > 1 Then
                       'obtain default from presentation
                       If Not mContext.SelectionObject.PresentationHierarchy Is Nothing Then
                           lFullHier = mContext.SelectionObject.PresentationHierarchy
                       Else
                           lFullHier = pHierarchies(2).FullHierarchy
                       End If
                   Else
                       'take first
                       lFullHier = pHierarchies(1).FullHierarchy
                   End If
                   pDefaultHierarchyValue = SelUIUtil.ToHierarchySelectionValue(lFullHier, mContext.SelectionObject, False)
               End If
           End If
       End Sub

#End Region

#Region "Get variables"
       Private Function GetVariables(ByVal pReadParams As SelUIVariablesReadParams) As SelUITableRows
           ' Loads the variables for the selection object into pValueSource first, so its
           ' Variables are current before they are filtered by kind, input type, and the selection
           ' object's date and version flags.
           pValueSource.LoadVariables(mContext.SelectionObject)
           Dim lVariables As Sel.ISelVariables
           lVariables = SelUIUtil.FilterVariables(pReadParams.VarType, pReadParams.VarSelType, pValueSource.Variables, mContext.SelectionObject.IsDate, mContext.SelectionObject.IsVersion)
           'filtering will be done later by the UI component itself
           Return CreateTableRows(lVariables)
       End Function

       ''' <summary>
       ''' Copies the variables in order into rows, reading the collection with 0-based indices.
       ''' Each row wraps its variable, which GetSelectionFromTableRows later reads back from the
       ''' row's Tag. An empty collection gives an empty row set.
       ''' </summary>
       Private Function CreateTableRows(ByVal pVariables As Sel.ISelVariables) As SelUITableRows
           Dim lVar As Sel.ISelVariable
           Dim lIndex As Integer
           Dim lCount As Integer
           lCount = pVariables.Count
           Dim lTableRows As New SelUITableRows

           For lIndex = 0 To lCount - 1
               lVar = pVariables.Item(lIndex)
               lTableRows.Add(New SelUITableRow(lVar))
           Next

           Return lTableRows
       End Function

#End Region
#End Region

#Region "Properties"

       Public ReadOnly Property AllowVariablesMaintenance() As Boolean
           Get
               Return mContext.SelectionObject.AllowVariableMaintenance
           End Get
       End Property

       Public ReadOnly Property Context() As Sel.ISelContext
           Get
               Return mContext
           End Get
       End Property

       Public ReadOnly Property VariableEditor() As Sel.ISelVariableEditor
           Get
               Return mContext.SelectionObject.VariableEditor
           End Get
       End Property

       Public ReadOnly Property VariableHierarchyEnabled() As Boolean
           Get
               ' True only for node variables when no hierarchy is active, because an active
               ' hierarchy is already fixed as the default in CreateHierarchies.
               Return (pCurrentVariableType = SELUIVariableType.HierNodeVariables AndAlso Not Context.SelectionObject.IsHierarchyActive)
           End Get
       End Property

       Public ReadOnly Property Hierarchies() As SelUIHierarchies
           Get
               Return pHierarchies
           End Get
       End Property

#Region "Properties for Controls on Variables toolbar"
#Region "Public Properties for usage in Init"
#End Region

#End Region

#End Region

#Region "Methods"

#Region "Retrieve Selection from rows"
       ''' <summary>
       ''' Turns picked rows into selection items with the equal operator and include sign. For node
       ''' variables the current hierarchy value is passed along, otherwise Nothing. When conversion
       ''' is supported, context-free variables under OLAP are converted together in one
       ''' GetValuesForVariables call, and their results are appended after the directly converted
       ''' rows, so the output order can differ from the row order.
       ''' </summary>
       Public Function GetSelectionFromTableRows(ByVal pRows As SelUITableRows) As SelUISelection
           Dim lSel As Sel.ISelFullSelectedValue
           Dim lVariable As Sel.ISelVariable
           Dim lRow As ISelUITableRow
           Dim lSelection As New SelUISelection

           Dim lVariables As Sel.ISelVariables
           Dim lVariableValues As Sel.ISelFullSelectedValues
           Dim lValueSource As Sel.ISelGetMetaData

           'return for variables
           Dim lCurrentHierValue As Sel.ISelFullSelectedValue

           lCurrentHierValue = Nothing
           If CurrentVariableType = SELUIVariableType.HierNodeVariables Then
               ' Falls back to the default hierarchy value when none has been chosen.
               lCurrentHierValue = CurrentVarHierarchyValue
           End If


           'special case: replace context free variable with expression - otherwise read values from server
           'check context free variables - if variable is context free and execution mode is OLAP -> replace variable with expression
           If mContext.ValueSource.SupportsContextFreeVariableConversion <> Sel.SELTSupport.SELTSupportNo Then
               If mContext.ValueSource.SupportsContextFreeVariableConversion = Sel.SELTSupport.SELTSupportYes Then
                   lValueSource = mContext.ValueSource
               Else
                   lValueSource = SelUIUtil.DefaultValueSource()
               End If
               ' Starts from an empty collection taken from the chosen source; it gathers only the
               ' variables that need batch conversion.
               lVariables = lValueSource.Variables.CreateVariables
               For Each lRow In pRows
                   lVariable = CType(lRow.Tag, Sel.ISelVariable)
                   'try to convert context free variables - but only if execution mode is OLAP
                   If lVariable.IsContextFree AndAlso mContext.ExecutionMode = Sel.SELTExecutionMode.SELTExecutionModeOLAP Then
                       'add variable to list that must be converted
                       lVariables.Add(lVariable)
                   Else
                       'convert variable directly if execution mode is not OLAP!!
                       lSel = Sel.SELConvert.ToSelectedValue(lVariable, lCurrentHierValue, mContext.SelectionObject, Sel.SELTOperatorType.SELTOperatorTypeEqual, Sel.SELTSignType.SELTSignTypeInclude)
                       lSelection.Add(SelUIUtil.ToSelectionItem(lSel, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
                   End If
               Next

               ' The batch call is skipped when no row needed conversion.
               If lVariables.Count > 0 Then
                   'GetValuesForVariables is implemented on LocalValueSource only (BExValueSource)
                   lValueSource.GetValuesForVariables(mContext.SelectionObject, lVariables, lVariableValues)
                   For Each lSel In lVariableValues
                       lSelection.Add(SelUIUtil.ToSelectionItem(lSel, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
                   Next
               End If
           Else
               ' Without conversion support, every row is converted directly and row order is
               ' kept.
               For Each lRow In pRows
                   lVariable = CType(lRow.Tag, Sel.ISelVariable)
                   'convert non-context free variables directly
                   lSel = Sel.SELConvert.ToSelectedValue(lVariable, lCurrentHierValue, mContext.SelectionObject, Sel.SELTOperatorType.SELTOperatorTypeEqual, Sel.SELTSignType.SELTSignTypeInclude)
                   lSelection.Add(SelUIUtil.ToSelectionItem(lSel, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
               Next
           End If

           Return lSelection
       End Function

#End Region

#End Region

#Region "Sel Variables"
       'SelVariables
       Friend ReadOnly Property AllowedVariableTypes() As SELUIVariableType()
           Get
               ' Returns the array itself, so callers share it with this controller rather than
               ' getting a copy.
               Return pAllowedVariableTypes
           End Get
       End Property

       Friend Property CurrentVariableType() As SELUIVariableType
           Get
               Return pCurrentVariableType
           End Get
           Set(ByVal pValue As SELUIVariableType)
               ' Reloads only on a real change, so setting the same kind again does not fetch
               ' anything.
               If pCurrentVariableType <> pValue Then
                   pCurrentVariableType = pValue
                   'update data
                   UpdateData()
               End If
           End Set
       End Property

       ''' <summary>
       ''' Applies the same mapping as FromUIVariableType to the current kind, giving the API kind
       ''' to use when a new variable is created.
       ''' </summary>
       Friend Function VariableTypeForCreation() As Sel.SELTVariableType
           Select Case CurrentVariableType
               Case SELUIVariableType.FlatVariables : Return Sel.SELTVariableType.SELTVariableTypeFlatHierarchies
               Case SELUIVariableType.HierarchyVariables : Return Sel.SELTVariableType.SELTVariableTypeHierarchies
               Case SELUIVariableType.HierNodeVariables : Return Sel.SELTVariableType.SELTVariableTypeHierarchyNode
               Case SELUIVariableType.TextVariables : Return Sel.SELTVariableType.SELTVariableTypeTexts
               Case SELUIVariableType.FormulaVariables : Return Sel.SELTVariableType.SELTVariableTypeFormulas
               Case Else : Return Sel.SELTVariableType.SELTVariableTypeFlatHierarchies
           End Select
       End Function

       Friend Sub ClearVariables()
           ' Empties the loaded variable list if there is one, then clears the shared data cache
           ' so the next read is not answered from stale entries.
           If Not pValueSource.Variables Is Nothing Then
               pValueSource.Variables.Clear()
           End If
           'erase cache, otherwise cached variable values will not be invalidated
           'GetValuesForVariables() creates a new valuesource, therefore cache must be empty for read requests
           Sel.SELDataCache.ClearCache()
       End Sub

#End Region

#Region "Manage variables Hierarchy States"
       'VarHier Hierarchy
       Friend Property CurrentVarHierarchyValue() As Sel.ISelFullSelectedValue
           Get
               ' The getter never stores the default, so setting this back to Nothing restores the
               ' default hierarchy.
               If pCurrentVarHierSelection Is Nothing Then
                   Return pDefaultHierarchyValue
               Else
                   Return pCurrentVarHierSelection
               End If
           End Get
           Set(ByVal pValue As Sel.ISelFullSelectedValue)
               pCurrentVarHierSelection = pValue
           End Set
       End Property

       ''' <summary>
       ''' Gives the hierarchy value built in CreateHierarchies, unaffected by any value set through
       ''' CurrentVarHierarchyValue.
       ''' </summary>
       Friend ReadOnly Property DefaultHierarchyValue() As Sel.ISelFullSelectedValue
           Get
               Return pDefaultHierarchyValue
           End Get
       End Property

#End Region
   End Class
