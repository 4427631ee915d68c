' Builds the range (interval) selection tool for one characteristic, plus a 1-based collection of
' tools. On creation, CreateFromContext takes the characteristic from the context, adds a
' custom-range view when values are allowed, and builds the operator list from the execution mode
' and multiplicities. A selection comes either from the first low and high interval values, put in
' ascending order and joined with the current operator, or from table rows whose tags hold
' variables. Variable lists are served by the overrides GetDataReadParamsForCurrentState, GetData
' and NotifyUIWithDataIfNeeded, and end in the VariablesLoaded event. Setting CurrentOperator
' raises CurrentOperatorChanged and then refreshes data through UpdateData.
Option Strict Off
Option Explicit On

Imports com.sap.bi.et.selector.api

Friend Class SelUIToolRangesController
	Inherits SelUIToolControllerBase

	Public Delegate Sub CurrentOperatorChangedEventHandler()
	Public Event CurrentOperatorChanged As CurrentOperatorChangedEventHandler

    Public Delegate Sub VariablesLoadedEventHandler(pValues As SelUITableRows)
	Public Event VariablesLoaded As VariablesLoadedEventHandler

	'--- attributes
	Private mCharacteristic As ISelInfoObject
	''' <summary>
	''' Filled by CreateOperators; mCurrentOperator starts as its first entry (Between) and is later
	''' replaced only by ChangeOperator, which accepts members of this list only.
	''' </summary>
	Private mOperators As SelUIOperators
	Private mCurrentOperator As SelUIOperator

	'--- code

	Public Sub New(pTool As SelUITool, pContext As ISelContext)
		MyBase.New(pTool, pContext)
	End Sub

    ''' <summary>
    ''' Only item 0 of each list is used. The result holds one include item built with the current
    ''' operator, or is empty when there is no low value; the high value may stay Nothing.
    ''' </summary>
    Public Function GetSelectionFromIntervals(pLowValues As ISelFullSelectedValues, pHighValues As ISelFullSelectedValues) As SelUISelection
        Dim lLowValue As ISelFullSelectedValue = Nothing
        Dim lHighValue As ISelFullSelectedValue = Nothing
        Dim lFlagToReverseForIntInC As Boolean = False
        Dim lSelection As New SelUISelection

        '-- take the first value of low and high values
        If (pLowValues IsNot Nothing) AndAlso (pLowValues.Count > 0) Then lLowValue = pLowValues.Item(0)
        If (pHighValues IsNot Nothing) AndAlso (pHighValues.Count > 0) Then lHighValue = pHighValues.Item(0)

        '-- check/fix that low is lower than high value --> we assume, that the minimum of high values is really the high value and the maximum of low values is the low value
        '-- this is however not always 100% correct, if the user enters low and high values for several intervals in the search string, e.g. 1:5;3:7 --> result should be 1:7 but this function delivers 1:5
        If (lLowValue IsNot Nothing) AndAlso (lHighValue IsNot Nothing) AndAlso (lLowValue.LowFlag <> SELTLowHighFlag.SELCLowHighUnknown) AndAlso (lHighValue.LowFlag <> SELTLowHighFlag.SELCLowHighUnknown) Then

            ' Ordering happens only when both values exist and neither LowFlag is unknown. For
            ' numeric types the internal values are compared with Val: with low "10" and high "9",
            ' 10 > 9, so the two are swapped and the range becomes 9 to 10.
            If SELConvert.isDataTypeNumeric(Characteristic.DataType) Then

                If (IsNumeric(lLowValue.ValueLowIntNC) = True) AndAlso (IsNumeric(lHighValue.ValueLowIntNC) = True) Then
                    ' If Val raises an overflow or cast exception, it is swallowed and the
                    ' original order is kept.
                    Try
                        If Val(lLowValue.ValueLowIntNC) > Val(lHighValue.ValueLowIntNC) Then
                            Dim lTempValue As ISelFullSelectedValue = lHighValue : lHighValue = lLowValue : lLowValue = lTempValue
                        End If
                    Catch exoverflow As OverflowException
                    Catch exinvalid As InvalidCastException
                    End Try
                End If

            ElseIf ((SELConvert.ISStringConvertableToInteger(lLowValue.ValueLowExtNC)) And (SELConvert.ISStringConvertableToInteger(lHighValue.ValueLowExtNC))) Then
                ' The external texts are checked as integers, but the internal values are compared
                ' numerically. For "9" and "10", Val gives 9 < 10 and nothing is swapped, whereas
                ' a plain string comparison would have put "9" after "10".
                If Val(lLowValue.ValueLowIntNC) > Val(lHighValue.ValueLowIntNC) Then
                    Dim lTempValue As ISelFullSelectedValue = lHighValue : lHighValue = lLowValue : lLowValue = lTempValue
                End If
            ElseIf Characteristic.AllowLowerCase = False Then
                    '-- compare the internal values
                    If (((lLowValue.ValueLowIntNC IsNot Nothing) AndAlso (lLowValue.ValueLowIntNC <> "")) And (((lHighValue.ValueLowIntNC) IsNot Nothing) AndAlso (lHighValue.ValueLowIntNC <> ""))) Then
                        ' Case-insensitive ordering through ToUpper. Internal values are used when
                        ' both are non-empty; otherwise the external values are compared.
                        If lLowValue.ValueLowIntNC.ToUpper > lHighValue.ValueLowIntNC.ToUpper Then
                            lFlagToReverseForIntInC = True
                        End If
                    ElseIf lLowValue.ValueLowExtNC.ToUpper > lHighValue.ValueLowExtNC.ToUpper Then
                        ' The external values are compared here because at least one internal
                        ' value is missing or empty.
                        lFlagToReverseForIntInC = True
                    End If

                    If lFlagToReverseForIntInC Then
                        Dim lTempValue As ISelFullSelectedValue = lHighValue : lHighValue = lLowValue : lLowValue = lTempValue
                    End If
                Else
                    '-- compare the internal values
                    If (((lLowValue.ValueLowIntNC IsNot Nothing) AndAlso (lLowValue.ValueLowIntNC <> "")) And (((lHighValue.ValueLowIntNC) IsNot Nothing) AndAlso (lHighValue.ValueLowIntNC <> ""))) Then
                        ' Lower case is allowed here, so the strings are compared without ToUpper
                        ' and letter case affects the order.
                        If lLowValue.ValueLowIntNC > lHighValue.ValueLowIntNC Then
                            lFlagToReverseForIntInC = True
                        End If
                    ElseIf lLowValue.ValueLowExtNC > lHighValue.ValueLowExtNC Then
                        lFlagToReverseForIntInC = True
                    End If

                    If lFlagToReverseForIntInC Then
                        Dim lTempValue As ISelFullSelectedValue = lHighValue : lHighValue = lLowValue : lLowValue = lTempValue
                    End If
                End If

        End If

        If (lLowValue IsNot Nothing) Then
            ' Requires mCurrentOperator to be set, which CreateOperators does during creation.
            Dim lResultValue As ISelFullSelectedValue = SELConvert.ToSelectedValue(lLowValue, lHighValue, mCurrentOperator.OperatorType, SELTSignType.SELCSignTypeInclude)
            ' The context flags decide whether the item uses a concatenated value and whether it
            ' is treated as a compound characteristic.
            Dim lSelectionItem As SelUISelectionItem = SELUIUtil.ToSelectionItem(lResultValue, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic)
            lSelection.Add(lSelectionItem)
        End If

        GetSelectionFromIntervals = lSelection
    End Function

    ''' <summary>
    ''' Yields one item per row, in row order. A row whose Tag is not a variable gives Nothing,
    ''' which is still passed to ToSelectionItem.
    ''' </summary>
    Public Function GetSelectionFromTableRows(pRows As SelUITableRows) As SelUISelection
        Dim lSelection As SelUISelection = New SelUISelection()

        '-- convert table rows to selection
        For Each lTableRow As ISelUITableRow In pRows
            Dim lResultValue As ISelFullSelectedValue = CreateSelectionRowFromTag(lTableRow.Tag)
            lSelection.Add(SELUIUtil.ToSelectionItem(lResultValue, Context.SelectionObject.UseConcatenatedValue, Context.SelectionObject.IsCompoundCharacteristic))
        Next

        Return lSelection
    End Function

    Friend ReadOnly Property Characteristic As ISelInfoObject
        Get
            ' Stays Nothing until CreateFromContext has run.
            Characteristic = mCharacteristic
        End Get
    End Property

	Friend ReadOnly Property Context As ISelContext
		Get
			Context = mContext
		End Get
	End Property

	Friend ReadOnly Property Operators As SelUIOperators
		Get
			Operators = mOperators
		End Get
	End Property

	Friend Property CurrentOperator As SelUIOperator
		Get
			CurrentOperator = mCurrentOperator
		End Get
		Set
			' Assigning the same instance again does nothing. Any other value goes through
			' ChangeOperator, which also ignores operators that are not in Operators.
			If value IsNot mCurrentOperator Then
				ChangeOperator(value)
			End If
		End Set
	End Property

	''' <summary>
	''' Only the custom-range view gets a dialog context: a copied value-help context that keeps the
	''' execution mode and disables contains-pattern. Every other view type returns Nothing.
	''' </summary>
	Friend Function GetContextForSelectorDialog() As ISelContext
        Dim lSelContext As ISelContext = Nothing
		Select Case mCurrentView.ViewType
			Case SelUIViewType.CustomRange
				lSelContext = SELUIUtil.CopyToValueHelpContext(mContext.SelectionObject, mContext.ValueSource, True)
				lSelContext.ExecutionMode = mContext.ExecutionMode
				lSelContext.AllowContainsPattern = False
			Case Else
				lSelContext = Nothing
		End Select
		GetContextForSelectorDialog = lSelContext
	End Function

	''' <summary>
	''' The characteristic is stored first; CreateViews and CreateOperators then read the selection
	''' object straight from mContext.
	''' </summary>
	Protected Overrides Sub CreateFromContext()
		mCharacteristic = mContext.SelectionObject
		CreateViews()
		CreateOperators()
	End Sub

	''' <summary>
	''' Only the Variables data type fills TableDataResult. For any other type the entry carries the
	''' read parameters and nothing else.
	''' </summary>
	Protected Overrides Function GetData(pReadParams As SelUIDataReadParams) As SelUICacheEntry
		Dim lCacheEntry As New SelUICacheEntry
		lCacheEntry.DataReadParams = pReadParams
		Select Case pReadParams.DataType
            Case SelUIDataType.Variables
                lCacheEntry.TableDataResult = GetVariables(pReadParams.VariablesReadParams)
		End Select
		GetData = lCacheEntry
	End Function

	''' <summary>
	''' Read parameters are filled only for the Variables view; any other view type returns
	''' parameters with default values.
	''' </summary>
	Protected Overrides Function GetDataReadParamsForCurrentState() As SelUIDataReadParams
		Dim lReadParams As New SelUIDataReadParams
		With lReadParams
			Select Case mCurrentView.ViewType
				Case SelUIViewType.Variables
					.DataType = SelUIDataType.Variables
					.VariablesReadParams = New SelUIVariablesReadParams
					With .VariablesReadParams
						.VarType = mContext.SelectionObject.VariableType
						.VarSelType = SELTParameterSelection.SELCParameterSelectionIntervals
					End With
			End Select
		End With
		GetDataReadParamsForCurrentState = lReadParams
	End Function

	''' <summary>
	''' On both paths VariablesLoaded is raised only for Variables data with a non-null result,
	''' whether the entry was just read or came from the cache.
	''' </summary>
	Protected Overrides Sub NotifyUIWithDataIfNeeded(lCacheEntry As SelUICacheEntry, lIsNewEntry As Boolean)
		If lIsNewEntry Then
			If (lCacheEntry.TableDataResult IsNot Nothing) Then
				Select Case lCacheEntry.DataReadParams.DataType
					Case SelUIDataType.Variables
                        RaiseEvent VariablesLoaded(lCacheEntry.TableDataResult)
				End Select
			End If
		Else
			Select Case lCacheEntry.DataReadParams.DataType
				Case SelUIDataType.Variables
                        If (lCacheEntry.TableDataResult IsNot Nothing) Then RaiseEvent VariablesLoaded(lCacheEntry.TableDataResult)
			End Select
		End If
	End Sub

	''' <summary>
	''' There is at most one view. When values are not allowed the collection stays empty and
	''' mCurrentView is not assigned here.
	''' </summary>
	Private Sub CreateViews()
		mViews = New SelUIViews
		Dim lRestrictions As Boolean = mContext.SelectionObject.AllowRestrictions
		If mContext.SelectionObject.AllowValues Then
            Dim lView As SelUIView = New SelUIView(SelUIViewType.CustomRange, SELTexts.Range, lRestrictions)
			mViews.Add(lView)
		End If

		If mViews.Count > 0 Then
			mCurrentView = mViews.Item(1)
		End If
	End Sub

	''' <summary>
	''' Between is always present, first in the list and initially current. Equal is added only in
	''' bypass-cache mode. The four comparison operators are added when value multiplicity is not
	''' None or range multiplicity is 0 or less. Contains-pattern also needs AllowContainsPattern.
	''' With value multiplicity None, range multiplicity 1 and normal mode, only Between is offered.
	''' </summary>
	Private Sub CreateOperators()
		mOperators = New SelUIOperators

		'--- Between
		Dim lOperator As SelUIOperator
		lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeBetween, SELTexts.Between)
		mOperators.Add(lOperator)
		' The operator collection is indexed from 1, so Item(1) is Between.
		mCurrentOperator = mOperators.Item(1)

		'--- Equal
		If mContext.ExecutionMode = SELTExecutionMode.SELCExecutionModeByPassCache Then
			lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeEqual, SELTexts.Equal)
			mOperators.Add(lOperator)
		End If

		'--- other operators
		If ((mContext.SelectionObject.ValueMultiplicity <> SELTMultiplicity.SELCMultiplicityNone) OrElse (mContext.SelectionObject.RangeMultiplicity <= 0)) Then

			'--- LessEqual
			lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeLessVk, SELTexts.LessEqual)
			mOperators.Add(lOperator)

			'--- GreaterEqual
			lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeGreaterVK, SELTexts.GreaterEqual)
			mOperators.Add(lOperator)

			'--- LessThan
			lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeLess, SELTexts.LessThan)
			mOperators.Add(lOperator)

			'--- GreaterThan
			lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeGreater, SELTexts.GreaterThan)
			mOperators.Add(lOperator)

			'--- Containing Pattern
			If mContext.AllowContainsPattern Then
				lOperator = New SelUIOperator(SELTOperatorType.SELCOperatorTypeContainingPattern, SELTexts.ContainsPattern)
				mOperators.Add(lOperator)
			End If
		End If
	End Sub

	''' <summary>
	''' Only ISelVariable tags become a value; a null tag or any other type gives Nothing.
	''' </summary>
	Private Function CreateSelectionRowFromTag(pTag As Object) As ISelFullSelectedValue
		If (pTag Is Nothing) Then
			CreateSelectionRowFromTag = Nothing
			Exit Function
		End If
		If TypeOf pTag Is ISelVariable Then
			' A variable becomes a single Equal include value with no high part, whatever the
			' current operator is.
			CreateSelectionRowFromTag = SELConvert.ToSelectedValue(CType(pTag, ISelVariable), Nothing, mContext.SelectionObject, SELTOperatorType.SELCOperatorTypeEqual, SELTSignType.SELCSignTypeInclude)
		Else
			CreateSelectionRowFromTag = Nothing
		End If
	End Function


	''' <summary>
	''' The new operator is stored before the event is raised, so handlers read it through
	''' CurrentOperator, and only then is the data refreshed.
	''' </summary>
	Private Sub ChangeOperator(pOperator As SelUIOperator)
        If (mOperators.Contains(pOperator)) Then
            mCurrentOperator = pOperator
            RaiseEvent CurrentOperatorChanged()
            UpdateData()
        End If
	End Sub

    Private Function GetVariables(pReadParams As SelUIVariablesReadParams) As SelUITableRows
        ' Variables are loaded lazily, once per value source; later calls reuse the loaded list.
        If mContext.ValueSource.Variables Is Nothing Then
            mContext.ValueSource.LoadVariables(mContext.SelectionObject)
        End If
        ' The list is narrowed by variable type, by the selection type from the read parameters
        ' (intervals here) and by the characteristic's date and version flags.
        Dim lVariables As ISelVariables = SelUIUtil.FilterVariables(pReadParams.VarType, pReadParams.VarSelType, mContext.ValueSource.Variables, mContext.SelectionObject.IsDate, mContext.SelectionObject.IsVersion)
        GetVariables = CreateTableRows(lVariables)
    End Function


    '-------- Support functions

    Private Function CreateTableRows(pVariables As ISelVariables) As SelUITableRows
		Dim lTableRows As New SelUITableRows
        Dim lRowsCount As Integer = pVariables.Count
		' ISelVariables is read from index 0, unlike the 1-based UI collections.
		For lRow As Integer = 0 To lRowsCount - 1
            Dim lVariable As ISelVariable = pVariables.Item(lRow)
			lTableRows.Add(New SelUITableRow(lVariable))
		Next
		CreateTableRows = lTableRows
	End Function

End Class


''' <summary>
''' A tool collection that is indexed from 1 and can also be looked up by tool type.
''' </summary>
Friend Class SelUITools
	Inherits CollectionBase

	Public Sub Add(pTool As SelUITool)
		List.Add(pTool)
	End Sub

	Default Public Property Item(pIndex As Integer) As SelUITool
		Get
			' Index 1 maps to list position 0; an index out of range fails in the underlying list.
			Item = List.Item(pIndex - 1)
		End Get
		Set
			List.Item(pIndex - 1) = Value
		End Set
	End Property

	''' <summary>
	''' A linear search in which the first tool of the given type wins when types repeat; Nothing
	''' when no tool matches.
	''' </summary>
	Default Public ReadOnly Property Item(pKey As SelUIToolType) As SelUITool
		Get
			For Each lTool As SelUITool In List
				If lTool.ToolType = pKey Then
					Item = lTool
					Exit Property
				End If
			Next
			Item = Nothing
		End Get
	End Property

	''' <summary>
	''' Membership is decided by tool type, not by instance, so a different tool of the same type
	''' counts as contained.
	''' </summary>
	Public Function Contains(pTool As SelUITool) As Boolean
		If (pTool Is Nothing) Then
			Contains = False
		Else
			Contains = (Item(pTool.ToolType) IsNot Nothing)
		End If
	End Function

End Class
