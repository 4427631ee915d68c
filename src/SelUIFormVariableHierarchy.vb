' Lets the user choose how a hierarchy is bound for a selection object: a fixed hierarchy name or
' a hierarchy variable, and, where the object depends on them, a version (fixed or variable) and a
' key date (default, fixed, variable, or a temporary hierarchy join). The caller sets
' SelectorContext, which builds the hierarchy list and the dependency flags, and Selections, and
' then shows the form. On Load, Init lays out only the panels that apply, fills the lists, sets up
' the variable pickers and copies the stored selection into the controls. Most radio button, combo
' and picker changes re-run ValidateInput, which enables OK and decides whether the result means
' no hierarchy. OK writes the controls back into the same Selections object through
' FillSelections, either as one combined value or as an empty set.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports com.sap.bi.et.selector.api


Friend Class SelUIFormVariableHierarchy
	Inherits Form

	''' <summary>
	''' Key of the blank first entry in the name list. Choosing it, or having nothing selected,
	''' makes ValidateInput treat the dialog as clearing the hierarchy. It is a marker key and is
	''' never written into the result.
	''' </summary>
	Private Const EMPTY_HIER_NAME As String = "!NO_HIER"

	''' <summary>
	''' Holds the selection object, value source, display and execution settings. It is replaced
	''' only through SelectorContext and is read by every Init step, so it must be set before the
	''' form loads.
	''' </summary>
	Private pContext As ISelContext
	''' <summary>
	''' The caller's selection set. FillSelections clears and refills this same object, so the
	''' caller sees the result through the reference it passed in.
	''' </summary>
	Private pSelections As ISelFullSelectedValues
	''' <summary>
	''' One entry per hierarchy of the selection object. Hierarchies that share a name but differ by
	''' version each get their own entry. ChangeContext rebuilds it.
	''' </summary>
	Private pHierarchies As SelUIHierarchies
	''' <summary>
	''' One entry per distinct hierarchy name, each carrying the versions of all same-named
	''' hierarchies in its HierVersionCollection. InitHierNameList builds it and OnHierNameChanged
	''' reads it.
	''' </summary>
	Private pVersionedHierarchies As SelUIHierarchies
	''' <summary>
	''' Dependency flags copied from the selection object by ChangeContext. InitDialogView picks its
	''' layout from the date and version flags.
	''' </summary>
	Private pHierTimeDependent As Boolean
	Private pHierVersionDependent As Boolean
	Private pHierStructureTimeDependent As Boolean
	Private pHierDateDependent As Boolean
	Private pDisplayMode As SelUIDisplayMode
	''' <summary>
	''' Extra height that each layout in InitDialogView adds once, below the result panel.
	''' </summary>
	Private pFormBufferHeight As Integer = 36
	Private pHierNamePanelHeight As Integer = 80
	Private pHierVersPanelHeight As Integer = 80
	Private pHierDatePanelHeight As Integer = 128
	Private pHierResultPanelHeight As Integer = 24
	''' <summary>
	''' Vertical gap placed after each visible selector panel in InitDialogView, the name panel
	''' included. For example, two gaps are added when the name and date panels show.
	''' </summary>
	Private pHierPanelGapHeight As Integer = 8
	''' <summary>
	''' Set by ValidateInput when no hierarchy is chosen. FillSelections then leaves the result
	''' empty and resets the flag.
	''' </summary>
	Private pDeleteHierarchy As Boolean
	''' <summary>
	''' Guard for cmbHierVersion_SelectedIndexChanged. While it is true, the nested selection events
	''' caused by that handler's own swap of the name entry pass through without swapping again.
	''' cmbHierName_SelectedIndexChanged clears it once the nested work is done.
	''' </summary>
	Private pVersionSelected As Boolean = False
	''' <summary>
	''' Set by SelectHierName when a name comes from the stored selection. The next version swap
	''' consumes the flag instead of raising pVersionSelected.
	''' </summary>
	Private pSelectionFromQD As Boolean = False

	Public Property SelectorContext() As ISelContext
		Get
			Return pContext
		End Get
		Set(ByVal Value As ISelContext)
			' Compared by reference. Assigning the same context again keeps the hierarchy list as
			' it is, while a different one rebuilds it.
			If Not pContext Is Value Then
				Me.ChangeContext(Value)
			End If
		End Set
	End Property


	Public Property Selections() As ISelFullSelectedValues
		Get
			Return pSelections
		End Get
		Set(ByVal Value As ISelFullSelectedValues)
			' No copy is made; FillSelections later writes into this object.
			pSelections = Value
		End Set
	End Property


	''' <summary>
	''' Order matters here. The display mode and layout come first, because list texts use
	''' pDisplayMode and InitDialogView reads the dependency flags. The lists and pickers must exist
	''' before InitDefaultSelections selects stored values in them. ValidateInput then sets OK's
	''' state for those values.
	''' </summary>
	Private Sub Init()

		Me.InitTexts()
		Me.InitDisplayMode()
		Me.InitDialogView()

		'sorting is no longer done by ddbox
		cmbHierName.Sorted = True
		cmbHierVersion.Sorted = True
		vhpHierVariables.Sorted = True
		vhpHierVersionVariable.Sorted = True
		vhpHierDateVariable.Sorted = True

		' Cleared before the stored values are replayed; the radio changes in
		' InitDefaultSelections then re-run ValidateInput through the handlers.
		pDeleteHierarchy = False

		Me.InitHierNameList()
		Me.InitHierNameVarList()

		Me.InitHierVersList()
		Me.InitHierVersVarList()

		Me.InitHierDateList()
		Me.InitHierDateVarList()
		'Initialization of tempHier list
		Me.InitTempHierList()

		Me.InitDefaultSelections()
		Me.ValidateInput()
		Me.InitTabOrder()
	End Sub

	Private Sub InitTexts()
		lblHierSelection.Text = SELTexts.SelectHierarchy
		lblHierDateSelection.Text = SELTexts.SelectHierarchyDate
		lblHierVersionSelection.Text = SELTexts.SelectHierarchyVersion

		rdbHierarchyName.Text = SELTexts.HierarchyName
		rdbHierVariable.Text = SELTexts.HierarchyVariables
		rdbHierVersion.Text = SELTexts.HierVersion
		rdbHierVersionVar.Text = SELTexts.HierVersionVariables
		rdbDefaultKeyDate.Text = SELTexts.HierDefaultDate
		rdbHierDate.Text = SELTexts.HierDate
		rdbHierDateVariable.Text = SELTexts.HierDateVariables
		rdbTemporaryHier.Text = SELTexts.HierTemporaryJoin
	End Sub

	Private Sub InitDisplayMode()
		' Dereferences pContext, so Init needs SelectorContext to have been set to a context
		' beforehand.
		pDisplayMode = SelUIUtil.ToUIDisplayMode(pContext.DisplayFormat)
	End Sub

	''' <summary>
	''' Puts the controls into a default state, then replays each stored value onto them. When
	''' pSelections holds several values, later ones overwrite what earlier ones set.
	''' </summary>
	Private Sub InitDefaultSelections()

		Dim lSelValue As ISelFullSelectedValue
		Dim lSelValues As ISelFullSelectedValues = New SelSelectedValues("dummy")

		' select first radio button before entering the loop to have hier name variables disabled
		rdbHierarchyName.Checked = True
		' The helpers are called directly because setting Checked raises CheckedChanged only for a
		' button whose state changes. A button that stays unchecked, like rdbHierVariable here,
		' would otherwise leave its picker's Enabled state untouched.
		Me.OnHierVariableChecked()
		rdbHierVersion.Checked = True
		Me.OnHierVersVarChecked()
		rdbDefaultKeyDate.Checked = True
		Me.OnHierDateChecked()
		Me.OnHierDateVarChecked()
		Me.OnHierTemporaryJoinChecked()

		' initialize context with defaults (current data) if pSelections is empty
		If pSelections Is Nothing Then

			' With nothing stored, a fresh empty set is created so that FillSelections has an
			' object to fill. The caller then sees the result only by reading Selections back.
			pSelections = New SelSelectedValues("dummy")
			cmbHierName.Text = String.Empty
			vhpHierVariables.Selections = Nothing
			vhpHierDateVariable.Selections = Nothing
			vhpHierVersionVariable.Selections = Nothing
			vhpTempHier.Selections = Nothing

		Else

			For Each lCurrentValue As ISelFullSelectedValue In pSelections

				Select Case lCurrentValue.HierNameFlag
					Case SELTLowHighFlag.SELTLowHighFlagSingleValue
						' user has chosen a certain hierarchy
						rdbHierarchyName.Checked = True
						Me.OnHierVariableChecked()
						' Selecting the name raises cmbHierName_SelectedIndexChanged, which fills
						' the version list before the version case below looks for its entry.
						Me.SelectHierName(lCurrentValue.HierName)

					Case SELTLowHighFlag.SELTLowHighFlagVariable
						rdbHierVariable.Checked = True
						lSelValues = New SelSelectedValues("dummy")
						lSelValue = New SelSelectedValue()
						' The stored hierarchy variable is shown in the picker as a variable entry
						' on the selection object's attribute. FillSelections reads its
						' ValueLowInt, ValueLowExt and ValueLowText back into HierName,
						' HierNameExt and HierText.
						lSelValue.InfoObjectName = CType(pContext.SelectionObject, ISelAttribute).TechName
						lSelValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagVariable
						lSelValue.ValueLowInt = lCurrentValue.HierName
						lSelValue.ValueLowExt = lCurrentValue.HierNameExt
						lSelValue.ValueLowText = lCurrentValue.HierText
						lSelValues.Add(lSelValue)
						vhpHierVariables.Selections = lSelValues
				End Select

				Select Case lCurrentValue.HierVersionFlag
					Case SELTLowHighFlag.SELTLowHighFlagSingleValue
						rdbHierVersion.Checked = True
						lSelValues = New SelSelectedValues("dummy")
						lSelValue = New SelSelectedValue()
						lSelValue.InfoObjectName = "0HIER_VERS"
						lSelValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
						lSelValue.ValueLowInt = lCurrentValue.HierVersion
						lSelValue.ValueLowExt = lCurrentValue.HierVersion
						lSelValue.ValueLowText = lCurrentValue.HierVersion
						lSelValues.Add(lSelValue)
						' The version list was filled by the name selection above, and the stored
						' version string is matched against its string items.
						cmbHierVersion.SelectedItem = lCurrentValue.HierVersion
						Me.OnHierVersVarChecked()
					Case SELTLowHighFlag.SELTLowHighFlagVariable
						rdbHierVersionVar.Checked = True
						lSelValues = New SelSelectedValues("dummy")
						lSelValue = New SelSelectedValue()
						lSelValue.InfoObjectName = "0HIER_VERS"
						lSelValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagVariable
						lSelValue.ValueLowInt = lCurrentValue.HierVersion
						lSelValue.ValueLowExt = lCurrentValue.HierVersionExt
						lSelValue.ValueLowText = lCurrentValue.HierVersionText
						lSelValues.Add(lSelValue)
						vhpHierVersionVariable.Selections = lSelValues
				End Select

				Select Case lCurrentValue.HierDateToFlag
					Case SELTLowHighFlag.SELTLowHighFlagSingleValue
						' Empty internal and external dates are how FillSelections stores the
						' default key date, so this branch round-trips that choice.
						If (lCurrentValue.HierDateTo = "" AndAlso lCurrentValue.HierDateToExt = "") Then
							rdbDefaultKeyDate.Checked = True
							Me.OnHierDateChecked()
						Else
							rdbHierDate.Checked = True
							' An 8-character internal value is converted directly. Otherwise the
							' external text is converted to internal form through the value
							' source. If that returns nothing, the picker keeps its current date.
							If lCurrentValue.HierDateTo IsNot Nothing AndAlso lCurrentValue.HierDateTo.Length = 8 Then
								vhpHierDate.Value = SELConvert.ToDate(lCurrentValue.HierDateTo)
							ElseIf lCurrentValue.HierDateToExt IsNot Nothing Then
								lSelValue = SelUIUtil.ConvertFromExternalToInternal("0DATE", lCurrentValue.HierDateToExt, pContext.ValueSource)
								If lSelValue IsNot Nothing Then
									vhpHierDate.Value = SELConvert.ToDate(lSelValue.ValueLowInt)
								End If
							End If
							Me.OnHierDefaultKeyDateChecked()
						End If
						Me.OnHierDateVarChecked()
						Me.OnHierTemporaryJoinChecked()
					Case SELTLowHighFlag.SELTLowHighFlagVariable
						rdbHierDateVariable.Checked = True
						' Disables the fixed-date picker, since rdbHierDate is unchecked in this
						' case.
						Me.OnHierDateChecked()
						lSelValues = New SelSelectedValues("dummy")
						lSelValue = New SelSelectedValue()
						lSelValue.InfoObjectName = "0DATE"
						lSelValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagVariable
						lSelValue.ValueLowInt = lCurrentValue.HierDateTo
						lSelValue.ValueLowExt = lCurrentValue.HierDateToExt
						lSelValue.ValueLowText = lCurrentValue.HierDateToText
						lSelValues.Add(lSelValue)
						vhpHierDateVariable.Selections = lSelValues
				End Select

				'Initialization of TempHier radiobutton & selectionlist
				If lCurrentValue.TempHierFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue Then
					rdbTemporaryHier.Checked = True
					' Re-applies the enabled states of the other date inputs now that
					' rdbTemporaryHier is the checked button.
					Me.OnHierDateChecked()
					Me.OnHierDefaultKeyDateChecked()
					Me.OnHierDateVarChecked()
					lSelValues = New SelSelectedValues("dummy")
					lSelValue = New SelSelectedValue()
					lSelValue.InfoObjectName = CType(pContext.SelectionObject, ISelAttribute).TechName
					lSelValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
					lSelValue.ValueLowInt = lCurrentValue.TempHierValue
					lSelValue.ValueLowExt = lCurrentValue.TempHierValue
					lSelValue.ValueLowText = lCurrentValue.TempHierValue
					lSelValues.Add(lSelValue)
					vhpTempHier.Selections = lSelValues
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Returns the variables for the date picker's selection object, or Nothing when that object
	''' disallows variables or its value source does not support them. With read-only support, the
	''' main context's value source supplies them; otherwise the default source does. Either source
	''' is asked to load them if it holds none yet.
	''' </summary>
	Private Function UpdateVariablesIfNeeded() As ISelVariables
		Dim lVariables As ISelVariables
		If Not vhpHierDateVariable.SelectorContext.SelectionObject.AllowVariables _
			Or vhpHierDateVariable.SelectorContext.ValueSource.SupportsVariables = SELTSupport.SELTSupportNot Then
			lVariables = Nothing
		Else
			Dim lValueSource As ISelGetMetaData
			If vhpHierDateVariable.SelectorContext.ValueSource.SupportsVariables = SELTSupport.SELTSupportRead Then
				lValueSource = pContext.ValueSource
			Else
				lValueSource = SelUIUtil.DefaultValueSource()
			End If
			If lValueSource.Variables Is Nothing Then
				lValueSource.LoadVariables(vhpHierDateVariable.SelectorContext.SelectionObject)
			End If
			lVariables = lValueSource.Variables
		End If
		Return lVariables
	End Function

	''' <summary>
	''' Rebuilds pHierarchies by wrapping each hierarchy of the new selection object. With a Nothing
	''' context, the list is left empty and the dependency flags keep their previous values. No
	''' controls are touched here; they are filled on Load.
	''' </summary>
	Private Sub ChangeContext(ByVal iContext As ISelContext)

		Dim lHierarchy As ISelHierarchy

		pContext = iContext

		If Not pHierarchies Is Nothing Then
			' Cleared in place rather than replaced, so the same list object survives context
			' changes.
			pHierarchies.Clear()
		Else
			pHierarchies = New SelUIHierarchies
		End If

		If Not pContext Is Nothing Then
			pHierTimeDependent = pContext.SelectionObject.IsTimeDependent
			pHierVersionDependent = pContext.SelectionObject.IsVersionDependent
			pHierStructureTimeDependent = pContext.SelectionObject.IsStructureTimeDependent
			' A hierarchy needs a date when either its nodes or its structure are time dependent.
			pHierDateDependent = pHierTimeDependent OrElse pHierStructureTimeDependent

			For Each lHierarchy In pContext.SelectionObject.Hierarchies
				pHierarchies.Add(New SelUIHierarchy(lHierarchy, pContext.SelectionObject))
			Next
		End If
	End Sub

	''' <summary>
	''' Fills the name combo with a blank entry plus one entry per distinct hierarchy name, and
	''' gathers the versions for each name. Example: hierarchies H1 v001, H1 v002 and H2 give the
	''' entries blank, H1 and H2. The first H1 object then gets HierVersionCollection {v001, v002}.
	''' </summary>
	Private Sub InitHierNameList()

		Dim lComboEntry As SelComboBoxEntry ' For showing dropdown list

		cmbHierName.Items.Clear()

		' default value (empty)
		lComboEntry = New SelComboBoxEntry
		lComboEntry.Key = EMPTY_HIER_NAME
		lComboEntry.Text = ""
		lComboEntry.Value = Nothing
		cmbHierName.Items.Add(lComboEntry)

		Dim lHier As SelUIHierarchy
		Dim lText As String


		' Rebuilt on each call so that names from a previous context do not remain.
		pVersionedHierarchies = New SelUIHierarchies

		For Each lHier In pHierarchies
			lComboEntry = New SelComboBoxEntry
			lComboEntry.Key = lHier.Name

			lText = lHier.FullHierarchy.DisplayText
			' A hierarchy without display text is shown by its quoted name, e.g. 'H1'.
			If Len(lText) < 1 Then
				lText = "'" & lHier.Name & "'"
			End If

			' Text follows pDisplayMode. LongText keeps the plain display text, which
			' FillSelections returns as HierText.
			lComboEntry.Text = SelUIGlobal.DisplayText(lHier.Name, lText, pDisplayMode, False)
			lComboEntry.LongText = lText
			lComboEntry.Value = lHier

			' Only the first hierarchy of each name gets a combo entry; later same-named ones just
			' add their version to that first object.
			If IsHierNamePresent(lComboEntry.Key) = False Then
				cmbHierName.Items.Add(lComboEntry)
				lHier.HierVersionCollection.Add(lHier.Version)
				pVersionedHierarchies.Add(lHier)
			Else
				' This collection is indexed from 1 to Count.
				For i As Integer = 1 To pVersionedHierarchies.Count
					If pVersionedHierarchies.Item(i).Name = lComboEntry.Key Then
						pVersionedHierarchies.Item(i).HierVersionCollection.Add(lHier.Version)
					End If
				Next
			End If
		Next


	End Sub

	''' <summary>
	''' Linear search by key over all combo entries, the blank entry included.
	''' </summary>
	Private Function IsHierNamePresent(ByVal iHierName As String) As Boolean
		For Each lComboEntry As SelComboBoxEntry In cmbHierName.Items
			If lComboEntry.Key = iHierName Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Selects the entry whose key equals the name and marks the selection as coming from stored
	''' data. If no entry matches, nothing changes. The result is False either way.
	''' </summary>
	Private Function SelectHierName(ByVal iHierName As String) As Boolean
		For Each lComboEntry As SelComboBoxEntry In cmbHierName.Items
			If lComboEntry.Key = iHierName Then
				cmbHierName.SelectedItem = lComboEntry
				' Set after the selection events above have run, so it affects the next version
				' change, such as the stored version chosen in InitDefaultSelections.
				pSelectionFromQD = True
				Exit For
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Gives the hierarchy-variable picker a fresh default context on the same attribute. It offers
	''' only variables of the hierarchy type, uses the main context's variable editor for
	''' maintenance, and shares that context's value source, execution mode and display format.
	''' </summary>
	Private Sub InitHierNameVarList()
		vhpHierVariables.SelectorContext = SELContextFactory.GetDefaultContext(SELTCaller.SELTCallerBEx, CType(pContext.SelectionObject, ISelAttribute).TechName)
		CType(vhpHierVariables.SelectorContext.SelectionObject, ISelAttribute).MetaDataLoaded = True
		' no history, no favourites, no settings
		vhpHierVariables.SelectorContext.SelectionObject.AllowHistory = False
		vhpHierVariables.SelectorContext.SelectionObject.AllowFavourites = False
		vhpHierVariables.SelectorContext.SelectionObject.AllowSettings = False
		' hierarchy variables don't have values, only variables (of type SELTVariableTypeHierarchy)
		CType(vhpHierVariables.SelectorContext.SelectionObject, ISelAttribute).AllowValues = False
		vhpHierVariables.SelectorContext.SelectionObject.AllowVariables = True
		'enabled the variable editor as in case of normal variable popup
		vhpHierVariables.SelectorContext.SelectionObject.VariableEditor = pContext.SelectionObject.VariableEditor
		vhpHierVariables.SelectorContext.SelectionObject.AllowVariableMaintenance = True
		vhpHierVariables.SelectorContext.ValueSource = pContext.ValueSource
		vhpHierVariables.SelectorContext.ExecutionMode = pContext.ExecutionMode
		vhpHierVariables.SelectorContext.DisplayFormat = pContext.DisplayFormat
		vhpHierVariables.SelectorContext.SelectionObject.VariableType = SELTVariableType.SELTVariableTypeHierarchy
		'Disable HierNameVar rdbutton when there is no hier variables available
		rdbHierVariable.Enabled = pContext.SelectionObject.AllowHierarchyVariables
	End Sub

	''' <summary>
	''' Only emptied here; OnHierNameChanged fills it once a name is selected.
	''' </summary>
	Private Sub InitHierVersList()

		cmbHierVersion.Items.Clear()
	End Sub

	''' <summary>
	''' Same set-up as the name-variable picker, but on the version characteristic and with
	''' single-value variables.
	''' </summary>
	Private Sub InitHierVersVarList()
		vhpHierVersionVariable.SelectorContext = SELContextFactory.GetDefaultContext(SELTCaller.SELTCallerBEx, "0HIER_VERS")
		CType(vhpHierVersionVariable.SelectorContext.SelectionObject, ISelAttribute).MetaDataLoaded = True
		' no history, no favourites, no settings
		vhpHierVersionVariable.SelectorContext.SelectionObject.AllowHistory = False
		vhpHierVersionVariable.SelectorContext.SelectionObject.AllowFavourites = False
		vhpHierVersionVariable.SelectorContext.SelectionObject.AllowSettings = False
		' hierarchy variables don't have values, only variables (of type SELTVariableTypeHierarchy)
		CType(vhpHierVersionVariable.SelectorContext.SelectionObject, ISelAttribute).AllowValues = False
		vhpHierVersionVariable.SelectorContext.SelectionObject.AllowVariables = True
		vhpHierVersionVariable.SelectorContext.SelectionObject.VariableType = SELTVariableType.SELTVariableTypeSingle
		vhpHierVersionVariable.SelectorContext.SelectionObject.AllowVariableMaintenance = True
		'enabled the variable editor as in case of normal variable popup
		vhpHierVersionVariable.SelectorContext.SelectionObject.VariableEditor = pContext.SelectionObject.VariableEditor
		vhpHierVersionVariable.SelectorContext.ValueSource = pContext.ValueSource
		vhpHierVersionVariable.SelectorContext.ExecutionMode = pContext.ExecutionMode
		vhpHierVersionVariable.SelectorContext.DisplayFormat = pContext.DisplayFormat
		'Disable HierVersionVar rdbutton when there is no hier variables available
		rdbHierVersionVar.Enabled = pContext.SelectionObject.AllowHierarchyVariables
	End Sub

	''' <summary>
	''' The temporary hierarchy picker is set up the reverse way of the variable pickers. It takes
	''' plain values with value help and no variables, supplied by a SelTempHierMetaData source
	''' rather than the main value source.
	''' </summary>
	Private Sub InitTempHierList()
		Dim lContext As ISelContext
		lContext = SELContextFactory.GetDefaultContext(SELTCaller.SELTCallerBEx, CType(pContext.SelectionObject, ISelAttribute).TechName)
		CType(lContext.SelectionObject, ISelAttribute).MetaDataLoaded = True
		lContext.SelectionObject.AllowHistory = False
		lContext.SelectionObject.AllowFavourites = False
		lContext.SelectionObject.AllowSettings = False
		CType(lContext.SelectionObject, ISelAttribute).AllowValues = True
		lContext.SelectionObject.AllowVariables = False
		CType(lContext.SelectionObject, ISelAttribute).AllowValueHelp = True
		lContext.ValueSource = New SelTempHierMetaData
		vhpTempHier.SelectorContext = lContext
		vhpTempHier.SelectorContext.ExecutionMode = pContext.ExecutionMode
		vhpTempHier.SelectorContext.DisplayFormat = pContext.DisplayFormat

	End Sub


	''' <summary>
	''' Single-value variables on the date characteristic. The radio button is enabled by the same
	''' AllowHierarchyVariables flag as the other variable buttons.
	''' </summary>
	Private Sub InitHierDateVarList()
		vhpHierDateVariable.SelectorContext = SELContextFactory.GetDefaultContext(SELTCaller.SELTCallerBEx, "0DATE")
		CType(vhpHierDateVariable.SelectorContext.SelectionObject, ISelAttribute).MetaDataLoaded = True
		' no history, no favourites, no settings
		vhpHierDateVariable.SelectorContext.SelectionObject.AllowHistory = False
		vhpHierDateVariable.SelectorContext.SelectionObject.AllowFavourites = False
		vhpHierDateVariable.SelectorContext.SelectionObject.AllowSettings = False
		' hierarchy variables don't have values, only variables (of type SELTVariableTypeHierarchy)
		CType(vhpHierDateVariable.SelectorContext.SelectionObject, ISelAttribute).AllowValues = False
		vhpHierDateVariable.SelectorContext.SelectionObject.AllowVariables = True
		vhpHierDateVariable.SelectorContext.SelectionObject.VariableType = SELTVariableType.SELTVariableTypeSingle
		vhpHierDateVariable.SelectorContext.SelectionObject.AllowVariableMaintenance = True
		'enabled the variable editor as in case of normal variable popup
		vhpHierDateVariable.SelectorContext.SelectionObject.VariableEditor = pContext.SelectionObject.VariableEditor
		vhpHierDateVariable.SelectorContext.ValueSource = pContext.ValueSource
		vhpHierDateVariable.SelectorContext.ExecutionMode = pContext.ExecutionMode
		vhpHierDateVariable.SelectorContext.DisplayFormat = pContext.DisplayFormat
		'Disable HIerDateVar rdbutton when there is no hier variables available
		rdbHierDateVariable.Enabled = pContext.SelectionObject.AllowHierarchyVariables
	End Sub

	Private Sub InitHierDateList()
		vhpHierDate.Calendar.NoneButton.Visible = False

		' The picker and its calendar use the culture derived from the context instead of the
		' current thread's culture.
		Dim lCultureInfo As System.Globalization.CultureInfo = SelUIUtil.getCultureInfo(pContext)

		vhpHierDate.UseCurrentCulture = False
		vhpHierDate.Culture = lCultureInfo
		vhpHierDate.Calendar.Culture = lCultureInfo

	End Sub

	''' <summary>
	''' The four branches cover every combination of the date and version flags. Each shows the
	''' panels that apply, stacks them from the top with a gap after each, puts the result panel
	''' below and sizes the form to match. Example: a date-only layout with panels 80, 128 and 24
	''' high gives 80+8+128+8+24+36 = 284.
	''' </summary>
	Private Sub InitDialogView()
		If pHierDateDependent And Not pHierVersionDependent Then   'INV,STRUC & Time dependent
			pnlHierVersionSelector.Visible = False
			pnlHierDateSelector.Visible = True
			Me.Height = pnlHierNameSelector.Height + pHierPanelGapHeight + pnlHierDateSelector.Height + pHierPanelGapHeight + pnlDialogResult.Height + pFormBufferHeight 'hierName, HierDate, Panel
			pnlHierNameSelector.Top = 0
			pnlHierDateSelector.Top = pnlHierNameSelector.Height + pHierPanelGapHeight
			pnlDialogResult.Top = pnlHierDateSelector.Top + pnlHierDateSelector.Height + pHierPanelGapHeight

			' Temporary join options appear only in layouts that have a date panel, and then only
			' if the selection object allows the join.
			rdbTemporaryHier.Visible = pContext.SelectionObject.IsTempHierJoinAllowed
			vhpTempHier.Visible = pContext.SelectionObject.IsTempHierJoinAllowed

		ElseIf pHierVersionDependent AndAlso pHierDateDependent Then  'INV,STRUC,VER & time dependent
			pnlHierVersionSelector.Visible = True
			pnlHierDateSelector.Visible = True
			Me.Height = pnlHierNameSelector.Height + pHierPanelGapHeight + pnlHierVersionSelector.Height + pHierPanelGapHeight + pnlHierDateSelector.Height + pHierPanelGapHeight + pnlDialogResult.Height + pFormBufferHeight
			pnlHierNameSelector.Top = 0
			pnlHierVersionSelector.Top = pnlHierNameSelector.Height + pHierPanelGapHeight
			pnlHierDateSelector.Top = pnlHierNameSelector.Height + pHierPanelGapHeight + pnlHierVersionSelector.Height + pHierPanelGapHeight
			pnlDialogResult.Top = pnlHierDateSelector.Top + pnlHierDateSelector.Height + pHierPanelGapHeight

			rdbTemporaryHier.Visible = pContext.SelectionObject.IsTempHierJoinAllowed
			vhpTempHier.Visible = pContext.SelectionObject.IsTempHierJoinAllowed
		ElseIf pHierVersionDependent And Not pHierDateDependent Then 'INV,STRUC,VER dependent
			pnlHierVersionSelector.Visible = True
			pnlHierDateSelector.Visible = False
			Me.Height = pnlHierNameSelector.Height + pHierPanelGapHeight + pnlHierVersionSelector.Height + pHierPanelGapHeight + pnlDialogResult.Height + pFormBufferHeight
			pnlHierNameSelector.Top = 0
			pnlHierVersionSelector.Top = pnlHierNameSelector.Height + pHierPanelGapHeight
			pnlDialogResult.Top = (pnlHierVersionSelector.Top + pnlHierVersionSelector.Height + pHierPanelGapHeight)

			rdbTemporaryHier.Visible = False
			vhpTempHier.Visible = False

		ElseIf Not pHierDateDependent AndAlso Not pHierVersionDependent Then   'transaction dependent
			pnlHierVersionSelector.Visible = False
			pnlHierDateSelector.Visible = False
			Me.Height = pnlHierNameSelector.Height + pHierPanelGapHeight + pnlDialogResult.Height + pFormBufferHeight
			pnlHierNameSelector.Top = 0
			pnlDialogResult.Top = pnlHierNameSelector.Top + pnlHierNameSelector.Height + pHierPanelGapHeight

			rdbTemporaryHier.Visible = False
			vhpTempHier.Visible = False

		End If
	End Sub

	''' <summary>
	''' Decides whether OK is enabled and whether the result means no hierarchy. A missing name or
	''' name variable is accepted and sets pDeleteHierarchy, which skips the version and date
	''' checks. Otherwise a visible version panel needs a version or version variable. A visible
	''' date panel needs a value only for the variable and temporary options; default and fixed
	''' dates always pass. Example: name H1 chosen, version panel shown, no version picked gives a
	''' disabled OK.
	''' </summary>
	Private Function ValidateInput() As Boolean

		Dim lValid As Boolean = True
		' Reset first so that the flag always reflects the current controls, which FillSelections
		' relies on.
		pDeleteHierarchy = False

		' step 1: does this form need to return any non-empty dialog result?
		' if no choice exists in question, return TRUE with Delete-Flag (pDeleteHierarchies)

		If rdbHierarchyName.Checked Then
			' second case
			' if name is not set ...
			If cmbHierName.SelectedItem Is Nothing OrElse CType(cmbHierName.SelectedItem, SelComboBoxEntry).Key = EMPTY_HIER_NAME Then
				' ... accept this (it's a valid dialog results, not defined)
				lValid = True
				pDeleteHierarchy = True
			End If
		ElseIf rdbHierVariable.Checked Then
			' third case
			' if variables are expected and variable hierarchy name variables are not set ...
			If GetSingleSelectedValue(vhpHierVariables.Selections) Is Nothing Then
				' ... accept this (it's a valid dialog results, not defined)
				lValid = True
				pDeleteHierarchy = True
			End If
		End If

		' step 2: if case 1. is not given, check if other values are ok.

		If pnlHierVersionSelector.Visible And lValid AndAlso pDeleteHierarchy = False Then
			' hierarchy has a version
			If rdbHierVersion.Checked Then
				' version is given directly
				If cmbHierVersion.SelectedItem Is Nothing Then
					lValid = False
				End If
			ElseIf rdbHierVersionVar.Checked Then
				' version is variable
				If GetSingleSelectedValue(vhpHierVersionVariable.Selections) Is Nothing Then
					lValid = False
				End If
			End If
		End If

		If pnlHierDateSelector.Visible And lValid AndAlso pDeleteHierarchy = False Then
			' hierarchy has a hierarchy date (structure or node version date)
			If rdbHierDateVariable.Checked Then
				' date is variable
				If GetSingleSelectedValue(vhpHierDateVariable.Selections) Is Nothing Then
					lValid = False
				End If
			ElseIf rdbTemporaryHier.Checked Then
				' Temporary hierarchy hasn't been given a value
				If Me.GetSingleSelectedValue(vhpTempHier.Selections) Is Nothing Then
					lValid = False
				End If
			End If
		End If

		' Called after every relevant change, so OK tracks the current state of the controls.
		btnOK.Enabled = lValid
		Return lValid

	End Function

	''' <summary>
	''' Panels are numbered by hundreds and their children after them. Tab order is applied within
	''' each container, so the hundreds keep the panel groups in top-to-bottom order.
	''' </summary>
	Private Sub InitTabOrder()
		pnlHierNameSelector.TabIndex = 100
		rdbHierarchyName.TabIndex = 101
		rdbHierVariable.TabIndex = 102
		cmbHierName.TabIndex = 103
		vhpHierVariables.TabIndex = 104

		pnlHierVersionSelector.TabIndex = 200
		rdbHierVersion.TabIndex = 201
		rdbHierVersionVar.TabIndex = 202
		cmbHierVersion.TabIndex = 203
		vhpHierVersionVariable.TabIndex = 204

		pnlHierDateSelector.TabIndex = 300
		rdbDefaultKeyDate.TabIndex = 301
		rdbHierDate.TabIndex = 302
		rdbHierDateVariable.TabIndex = 303
		rdbTemporaryHier.TabIndex = 304

		vhpHierDate.TabIndex = 305
		vhpHierDateVariable.TabIndex = 306
		vhpTempHier.TabIndex = 307
	End Sub


	''' <summary>
	''' Builds one combined value from the name, version and date choices and adds it to
	''' pSelections. When pDeleteHierarchy is set, pSelections is left empty instead. The version
	''' and date parts are filled only for visible panels, so a hierarchy without them yields a
	''' value whose version and date flags keep their defaults.
	''' </summary>
	Private Sub FillSelections()
		Dim lValue As ISelFullSelectedValue = New SelSelectedValue()

		If Not pSelections Is Nothing Then
			pSelections.Clear()
		End If

		' Relies on ValidateInput having run for the current state. For the same reason, the name
		' branch below can cast SelectedItem without a null check, because ValidateInput flags an
		' empty name for deletion.
		If pDeleteHierarchy = True Then
			pDeleteHierarchy = False
			Return
		End If

		If rdbHierarchyName.Checked Then
			Dim lComboEntry As SelComboBoxEntry = CType(cmbHierName.SelectedItem, SelComboBoxEntry)
			lValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagNone
			If lComboEntry.Key IsNot Nothing AndAlso lComboEntry.Key <> EMPTY_HIER_NAME Then
				'user has chosen a certain hierarchy
				lValue.HierNameFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
				lValue.HierName = lComboEntry.Key
				lValue.HierText = lComboEntry.LongText
			End If
		Else
			Dim lSingleSelectedValue As ISelFullSelectedValue = GetSingleSelectedValue(vhpHierVariables.Selections)
			'variables are required
			If Not lSingleSelectedValue Is Nothing Then
				lValue.LowFlag = SELTLowHighFlag.SELTLowHighFlagNone
				lValue.HierNameFlag = SELTLowHighFlag.SELTLowHighFlagVariable
				lValue.HierName = lSingleSelectedValue.ValueLowInt
				lValue.HierNameExt = lSingleSelectedValue.ValueLowExt
				lValue.HierText = lSingleSelectedValue.ValueLowText
			End If
		End If

		If pnlHierVersionSelector.Visible Then
			If rdbHierVersion.Checked Then
				If Not cmbHierVersion.SelectedItem Is Nothing Then
					' Version items are plain strings, so ToString yields the version itself.
					' Blank versions are not written.
					Dim lSelectedVersion As String = cmbHierVersion.SelectedItem.ToString()
					'user has selected a certain hierarchy version
					If lSelectedVersion IsNot Nothing AndAlso lSelectedVersion.Trim.Length > 0 Then
						lValue.HierVersionFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
						lValue.HierVersion = lSelectedVersion
						lValue.HierVersionExt = lSelectedVersion
						lValue.HierVersionText = lSelectedVersion
					End If
				End If
			Else
				Dim lSingleSelectedValue As ISelFullSelectedValue = GetSingleSelectedValue(vhpHierVersionVariable.Selections)
				'variables are required
				If Not lSingleSelectedValue Is Nothing Then
					lValue.HierVersionFlag = SELTLowHighFlag.SELTLowHighFlagVariable
					lValue.HierVersion = lSingleSelectedValue.ValueLowInt
					lValue.HierVersionExt = lSingleSelectedValue.ValueLowExt
					lValue.HierVersionText = lSingleSelectedValue.ValueLowText
				End If
			End If
		End If

		If pnlHierDateSelector.Visible Then
			If rdbDefaultKeyDate.Checked Then
				lValue.HierDateToFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
				' Empty strings mark the default key date, and InitDefaultSelections maps them
				' back to rdbDefaultKeyDate.
				lValue.HierDateTo = ""
				lValue.HierDateToExt = ""
				lValue.HierDateToText = ""
			ElseIf rdbHierDate.Checked Then
				lValue.HierDateToFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
				' The internal form comes from SELConvert.ToAbap. The external form and text fall
				' back to the internal value when conversion through the value source returns
				' nothing.
				lValue.HierDateTo = SELConvert.ToAbap(vhpHierDate.Value)
				Dim lSingleSelectedValue As ISelFullSelectedValue = SelUIUtil.ConvertFromInternalToExternal("0DATE", lValue.HierDateTo, pContext.ValueSource)
				If Not lSingleSelectedValue Is Nothing Then
					lValue.HierDateToExt = lSingleSelectedValue.ValueLowExt
					lValue.HierDateToText = lSingleSelectedValue.ValueLowText
				Else
					lValue.HierDateToExt = lValue.HierDateTo
					lValue.HierDateToText = lValue.HierDateTo
				End If
			ElseIf rdbTemporaryHier.Checked Then
				Dim lSingleSelectedValue As ISelFullSelectedValue = GetSingleSelectedValue(vhpTempHier.Selections)
				If Not lSingleSelectedValue Is Nothing Then
					' Only TempHierFlag is set here. The value's external form and text go into
					' the HierDateTo fields, while HierDateToFlag keeps its default.
					lValue.TempHierFlag = SELTLowHighFlag.SELTLowHighFlagSingleValue
					lValue.TempHierValue = lSingleSelectedValue.ValueLowInt
					lValue.HierDateToExt = lSingleSelectedValue.ValueLowExt
					lValue.HierDateToText = lSingleSelectedValue.ValueLowText
				End If
			Else
				Dim lSingleSelectedValue As ISelFullSelectedValue = GetSingleSelectedValue(vhpHierDateVariable.Selections)

				If Not lSingleSelectedValue Is Nothing Then
					'variables are required
					lValue.HierDateToFlag = SELTLowHighFlag.SELTLowHighFlagVariable
					lValue.HierDateTo = lSingleSelectedValue.ValueLowInt
					lValue.HierDateToExt = lSingleSelectedValue.ValueLowExt
					lValue.HierDateToText = lSingleSelectedValue.ValueLowText
				End If
			End If
		End If
		pSelections.Add(lValue)
	End Sub

	''' <summary>
	''' Returns the first entry (index 0), or Nothing for a missing or empty set; any further
	''' entries are ignored.
	''' </summary>
	Private Function GetSingleSelectedValue(ByVal iSelections As ISelFullSelectedValues) As ISelFullSelectedValue
		If iSelections Is Nothing OrElse iSelections.Count < 1 Then
			Return Nothing
		Else
			Return iSelections.Item(0)
		End If
	End Function

	''' <summary>
	''' This and the following helpers tie one input control's Enabled state to its radio button.
	''' They are called both from the CheckedChanged handlers and directly during
	''' InitDefaultSelections.
	''' </summary>
	Private Sub OnHierNameChecked()
		' enable or disable dialog elements
		cmbHierName.Enabled = rdbHierarchyName.Checked
	End Sub

	Private Sub OnHierVariableChecked()
		' enable or disable dialog elements
		vhpHierVariables.Enabled = rdbHierVariable.Checked
	End Sub

	Private Sub OnHierVersionChecked()
		' enable or disable dialog elements
		cmbHierVersion.Enabled = rdbHierVersion.Checked
	End Sub

	Private Sub OnHierVersVarChecked()
		' enable or disable dialog elements
		vhpHierVersionVariable.Enabled = rdbHierVersionVar.Checked
	End Sub

	Private Sub OnHierDateChecked()
		' enable or disable dialog elements
		vhpHierDate.Enabled = rdbHierDate.Checked
	End Sub

	Private Sub OnHierDateVarChecked()
		' enable or disable dialog elements
		vhpHierDateVariable.Enabled = rdbHierDateVariable.Checked
	End Sub

	Private Sub OnHierDefaultKeyDateChecked()

	End Sub

	Private Sub OnHierTemporaryJoinChecked()
		vhpTempHier.Enabled = rdbTemporaryHier.Checked
	End Sub
	''' <summary>
	''' Only hierarchies with versions use the version list. It is rebuilt from the merged entry
	''' for the chosen name with duplicates skipped, then the first entry is selected, then the
	''' previous selection, if the new list holds it, is assigned again.
	''' </summary>
	Private Sub OnHierNameChanged()
		Dim lComboEntry As SelComboBoxEntry

		If pHierVersionDependent Then
			' Never Nothing here, because cmbHierName_SelectedIndexChanged returns early on an
			' empty selection.
			lComboEntry = CType(cmbHierName.SelectedItem, SelComboBoxEntry)
			Dim lValues As ISelSelectionConditions
			Dim lValue As ISelSelectionCondition

			lValues = New SelSelectionConditions("dummy")

			Dim lTempStoreSelection As Object = cmbHierVersion.SelectedItem

			' Clearing the selection raises cmbHierVersion_SelectedIndexChanged with no item,
			' which that handler passes over.
			cmbHierVersion.SelectedItem = Nothing
			cmbHierVersion.Items.Clear()

			For Each lHier As SelUIHierarchy In pVersionedHierarchies
				If lHier.Name = lComboEntry.Key Then

					For Each item As String In lHier.HierVersionCollection
						If Not cmbHierVersion.Items.Contains(item) Then
							cmbHierVersion.Items.Add(item)
						End If
					Next

					lValue = New SelSelectionCondition
					lValue.LowValue = lHier.Version

					lValue.ObjName = "0HIER_VERS"

					lValue.Operator = SELTOperatorType.SelTOperatorTypeEq
					lValue.Sign = SELTSignType.SELTSignTypeI
					lValue.PresentationFormat = SELTPresFormat.SELTPresViewInternal

					If Not lValues.Contains(lValue.Key) Then
						lValues.Add(lValue)
					End If
				End If

			Next

			' select first entry if any
			If cmbHierVersion.Items.Count > 0 Then
				' Raises cmbHierVersion_SelectedIndexChanged, which may swap the name entry unless
				' pVersionSelected is set.
				cmbHierVersion.SelectedIndex = 0
			End If

			If lTempStoreSelection IsNot Nothing AndAlso cmbHierVersion.Items.Contains(lTempStoreSelection) Then cmbHierVersion.SelectedItem = lTempStoreSelection

		End If

	End Sub

	Private Sub OnOkClick()
		Me.FillSelections()

	End Sub

	Private Sub OnDisplayFormatChanged(ByVal iNewFormat As SELTPresentation)
		' Compares UI modes, not raw formats, so a format change that maps to the same mode does
		' nothing. Otherwise all four pickers are redrawn in the new format.
		If pDisplayMode <> SelUIUtil.ToUIDisplayMode(iNewFormat) Then
			' check, if display format did change
			pDisplayMode = SelUIUtil.ToUIDisplayMode(iNewFormat)
			' display data in new display mode
			vhpHierDateVariable.ChangeDisplayFormat(iNewFormat)
			vhpHierVariables.ChangeDisplayFormat(iNewFormat)
			vhpHierVersionVariable.ChangeDisplayFormat(iNewFormat)
			vhpTempHier.ChangeDisplayFormat(iNewFormat)
		End If
	End Sub

	Public Sub New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call

	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Me.OnOkClick()
	End Sub
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Init runs on Load, so SelectorContext and Selections must be set before the form is shown.
	''' </summary>
	Private Sub SelUIFormVariableHierarchy_Load(ByVal iSender As Object, ByVal iEvents As System.EventArgs) Handles MyBase.Load
		Me.Init()
	End Sub

	Private Sub rdbHierarchyName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierarchyName.CheckedChanged
		OnHierNameChecked()
		ValidateInput()
	End Sub

	Private Sub rdbHierVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierVariable.CheckedChanged
		OnHierVariableChecked()
	End Sub

	Private Sub rdbHierVersion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierVersion.CheckedChanged
		Me.OnHierVersionChecked()
		Me.ValidateInput()
	End Sub

	Private Sub rdbHierVersionVar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierVersionVar.CheckedChanged
		Me.OnHierVersVarChecked()
	End Sub

	Private Sub rdbDefaultKeyDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbDefaultKeyDate.CheckedChanged
		OnHierDefaultKeyDateChecked()
		ValidateInput()
	End Sub

	Private Sub rdbHierDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierDate.CheckedChanged
		OnHierDateChecked()
		ValidateInput()
	End Sub

	Private Sub rdbTemporaryHier_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbTemporaryHier.CheckedChanged
		OnHierTemporaryJoinChecked()
		ValidateInput()
	End Sub

	Private Sub rdbHierDateVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbHierDateVariable.CheckedChanged
		OnHierDateVarChecked()
		ValidateInput()
	End Sub

	Private Sub cmbHierName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbHierName.SelectedIndexChanged
		' Mono (unlike .NET) raises this event with no selection when the version handler removes
		' the selected entry; the entry it adds and selects next raises it again.
		If cmbHierName.SelectedItem Is Nothing Then Return
		OnHierNameChanged()
		ValidateInput()
		' Clears the guard set by cmbHierVersion_SelectedIndexChanged, after the nested version
		' events triggered by its entry swap have run.
		pVersionSelected = False
	End Sub

	''' <summary>
	''' Each picker change first passes its display format on to all pickers, then revalidates.
	''' </summary>
	Private Sub vhpHierDateVariable_SelectionChanged(ByVal iSender As Object) Handles vhpHierDateVariable.SelectionChanged
		OnDisplayFormatChanged(vhpHierDateVariable.SelectorContext.DisplayFormat)
		ValidateInput()
	End Sub

	Private Sub vhpHierVariables_SelectionChanged(ByVal iSender As Object) Handles vhpHierVariables.SelectionChanged
		OnDisplayFormatChanged(vhpHierVariables.SelectorContext.DisplayFormat)
		ValidateInput()
	End Sub

	Private Sub vhpHierVersionVariable_SelectionChanged(ByVal iSender As Object) Handles vhpHierVersionVariable.SelectionChanged
		OnDisplayFormatChanged(vhpHierVersionVariable.SelectorContext.DisplayFormat)
		ValidateInput()
	End Sub

	Private Sub vhpTempHier_SelectionChanged(ByVal iSender As Object) Handles vhpTempHier.SelectionChanged
		OnDisplayFormatChanged(vhpTempHier.SelectorContext.DisplayFormat)
		ValidateInput()
	End Sub

	Private Sub vhpHierDate_OnPopup(ByVal sender As Object, ByVal e As System.EventArgs) Handles vhpHierDate.OnPopup
		' The popup has its own calendar, so its None button is hidden again each time it opens.
		Me.vhpHierDate.PopupWindow.Calendar.NoneButton.Visible = False
	End Sub

       ''' <summary>
       ''' When a version is chosen, replaces the selected name entry with a new one whose Value is
       ''' the hierarchy object for that exact name and version. Selecting the new entry re-enters
       ''' cmbHierName_SelectedIndexChanged and OnHierNameChanged, which rebuild the version list
       ''' and raise this handler again. pVersionSelected makes those nested calls pass through
       ''' without swapping.
       ''' </summary>
       Private Sub cmbHierVersion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHierVersion.SelectedIndexChanged
           Dim lSelectedVersion As Object = cmbHierVersion.SelectedItem

           Dim lComboEntry As SelComboBoxEntry = CType(cmbHierName.SelectedItem, SelComboBoxEntry)

           ' Searches pHierarchies rather than pVersionedHierarchies, because only the full list
           ' holds a separate object per version.
           For Each lHier As SelUIHierarchy In pHierarchies

               ' Matches by name and version string, and the first match ends the handler.
               If Not pVersionSelected AndAlso (lHier.Name.ToString = lComboEntry.Key.ToString) AndAlso (lSelectedVersion IsNot Nothing AndAlso lHier.Version.ToString = lSelectedVersion.ToString) Then


                   cmbHierName.Items.Remove(cmbHierName.SelectedItem)

                   Dim lEntry As SelComboBoxEntry = New SelComboBoxEntry()
                   lEntry.Key = lHier.Name

                   Dim lText As String = lHier.FullHierarchy.DisplayText
                   If Len(lText) < 1 Then
                       lText = "'" & lHier.Name & "'"
                   End If

                   lEntry.Text = SelUIGlobal.DisplayText(lHier.Name, lText, pDisplayMode, False)
                   lEntry.LongText = lText
                   lEntry.Value = lHier

                   ' When pSelectionFromQD is set, this swap only clears it and leaves
                   ' pVersionSelected down. The nested version events it causes are then unguarded
                   ' and can swap the entry once more.
                   If Not pSelectionFromQD Then
                       pVersionSelected = True
                   Else
                       pSelectionFromQD = False
                   End If
                   cmbHierName.Items.Add(lEntry)
                   ' Sorted is on, so the new entry is placed by sort order. Selecting it triggers
                   ' the nested events described above.
                   cmbHierName.SelectedItem = lEntry

                   Return

               End If
           Next

       End Sub
End Class
