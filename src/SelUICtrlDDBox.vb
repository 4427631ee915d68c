Imports com.sap.bi.et.selector.api

Public Class SelUICtrlDDBox
    Inherits System.Windows.Forms.UserControl
    Implements com.sap.bi.et.selector.api.ISelSelector

    Dim var_IsNonExisitngMasterDataValuesSupported As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    'GLOBAL MEMBERVARIABLES
    Dim pIsEditable As Boolean = False
    Dim pIsHierEditable As Boolean = False
    Dim pVarNodeToResolve As Boolean = False
    Dim pContainsErrors As Boolean = False
    ''' <summary>
    ''' This starts as True, but InitializeProperties clears it on Load, so leaving focus without
    ''' typing does not validate.
    ''' </summary>
    Dim pValidationRequired As Boolean = True
    Dim pValues As ISelFullSelectedValues
    Dim pPreSelections As ISelFullSelectedValues
    Dim pContext As ISelContext
    Dim pDisplayMode As SelUIDisplayMode = SelUIDisplayMode.Default
    Dim pCheckAndAllowUserData As Boolean = False
    ' Controls SelectedIndexChanged event handler. SelectedIndexChanged needs to be 
    ' raised whenever combo selection changed by the user. However, it should not be 
    ' processed when Combo's Items get refilled by the program itself.
    Dim pHandleSelectedIndexChangedEvent As Boolean = True
    ' Controls TextChanged event handler. TextChanged event handler sets Dirty=True for 
    ' Hierarchical variable. However, it should not set Dirty=True when Combo's Items 
    ' get refilled by the program itself. On the other hand, it should set Dirty=True 
    ' when user types a value in Combo's text box.
    Dim pIgnoreTextChangedEvent As Boolean = False
    ''' <summary>
    ''' Defaults to False, so typed text is parsed locally and not validated against master data
    ''' unless the host enables it.
    ''' </summary>
    Dim pValidateUserEntries As Boolean

    Private Sub SelUICtrlDDBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        InitializeTexts()
        InitializeImages()
        InitializeProperties()
        InitHelp()
    End Sub

    Private Sub SelUICtrlDDBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Resize
        ' The height is capped at cMAX_HEIGHT, the size given to the combo and button, so the
        ' control never grows taller than one row.
        If Me.Height > cMAX_HEIGHT Then
            Me.Height = cMAX_HEIGHT
        End If
    End Sub

    Private Sub cmdValueHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdValueHelp.Click
        Cursor = SelUIUtil.DisplayBusy
        OnValueHelpButtonClick()
        Cursor = SelUIUtil.DisplayDefault
    End Sub

    Private Sub picValueHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles picValueHelp.Click
        Cursor = SelUIUtil.DisplayBusy
        OnValueHelpButtonClick()
        Cursor = SelUIUtil.DisplayDefault
    End Sub

    ' Clear ALL caches so that the new selected IObject data should be loaded from BW.
    Private Sub ClearAllCache()
        SELDataCache.ClearCache()
    End Sub

    Private Sub RaiseContextNeeded()
        ' The cache is cleared before asking the host, so metadata for a newly supplied context is
        ' fetched fresh.
        If pContext Is Nothing OrElse Not CType(pContext.SelectionObject, ISelAttribute).MetaDataLoaded Then
            ClearAllCache()
            RaiseEvent ContextNeeded(Me)
        End If
    End Sub

    Private Sub cbxValueHelp_SelectedIndexChanged(ByVal iSender As Object, ByVal iEvent As System.EventArgs) _
    Handles cbxValueHelp.SelectedIndexChanged
        Dim iNextValue As Object
        Dim lHiddenValue As SelComboBoxEntry
        Dim lSelectedValue As ISelFullSelectedValue
        ' This flag suppresses exactly one event. It is reset here, so only the
        ' SelectedIndexChanged that follows the programmatic text write in FillComboTextSelections
        ' is skipped. Any later user pick is handled normally.
        If pHandleSelectedIndexChangedEvent = False Then
            pHandleSelectedIndexChangedEvent = True
            Exit Sub
        End If
        If pValues IsNot Nothing Then
            pValues.Clear()
        Else
            pValues = New SelSelectedValues("dummy")
        End If
        If Not cbxValueHelp.SelectedItem Is Nothing Then
            iNextValue = CType(cbxValueHelp.SelectedItem, SelComboBoxEntry).Value
            ' Case 1: Share : Value is ValueSet
            ' Add all children into selected values.
            If TypeOf iNextValue Is ISelPersonalValue Then
                Dim lValueSet As ISelPersonalValue = CType(iNextValue, ISelPersonalValue)
                lHiddenValue = CType(cbxValueHelp.SelectedItem, SelComboBoxEntry)
                AddValueSetToSelection(lValueSet, lHiddenValue)
                ' Case 2: HISTORY/FAVORITE.
                ' Value is Pre-selection  
            ElseIf Not TypeOf iNextValue Is String Then
                ' For new values from Favorites and other source , user can multi select 
                ' values. So the set is iterated in the combo drop and added individually
                If TypeOf iNextValue Is ISelFullSelectedValues Then
                    For Each lValue As ISelFullSelectedValue In CType(iNextValue, ISelFullSelectedValues)
                        pValues.Add(lValue)
                    Next
                Else
                    ' Case 3: All VALUES.
                    ' Value is ValueStruct
                    lSelectedValue = CType(iNextValue, ISelFullSelectedValue)
                    ' Values are de-duplicated by their selected-value key.
                    If Not pValues.Contains(SELConvert.ToSelectedValueKey(lSelectedValue)) Then
                        pValues.Add(lSelectedValue)
                    End If
                End If
            End If
            ' A picked entry is already valid, so the error icon is cleared and no validation runs
            ' on focus loss.
            pValidationRequired = False
            errProvider.SetError(Me, "")
        End If
        'Tell the world
        RaiseEvent SelectionChanged(Me)
    End Sub

    Private Sub cbxValueHelp_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxValueHelp.DropDownClosed
        Dim currentSelection As String
        If pContext.AllowExternalInput And Not Me.cbxValueHelp.Items Is Nothing Then
            currentSelection = GetSelectedItemKey()

            ' The items are copied out first because Items.Clear below empties the collection
            ' being iterated.
            Dim items As ArrayList = New ArrayList()
            items.AddRange(Me.cbxValueHelp.Items)
            Me.cbxValueHelp.Items.Clear()
            For Each comboEntry As SelComboBoxEntry In items
                Dim itemEntry As SelComboBoxEntry = CType(comboEntry.Clone(), SelComboBoxEntry)
                itemEntry.ForceKeyDisplay = True
                Me.cbxValueHelp.Items.Add(itemEntry)
            Next comboEntry

            ' Items.Clear drops the selection, so it is restored by the key captured before the
            ' rebuild. The entries are then replaced by clones with ForceKeyDisplay set, so the
            ' list shows keys while free input is allowed.
            Me.SelectItemByKey(currentSelection)
        End If

    End Sub

    ''' <summary>
    ''' An empty string means no errors; callers compare against "". For values A and B the text is
    ''' the tooltip message, " : ", then A and B, each on its own line.
    ''' </summary>
    Private Function GetErrorString(ByVal iErrorValues As ISelFullSelectedValues) As String
        Dim lErrorString As String = ""
        If iErrorValues IsNot Nothing AndAlso iErrorValues.Count > 0 Then
            lErrorString = SELTexts.ErrorMessageToolTip & " : " & vbNewLine
            For Each lErrorValue As ISelFullSelectedValue In iErrorValues
                lErrorString &= lErrorValue.ValueLowExt & vbNewLine
            Next
        End If
        Return lErrorString
    End Function

    ''' <summary>
    ''' For values A and B the text is the master-data message, the separator, then "A;B;".
    ''' </summary>
    Private Function GetWarningString(ByVal iErrorValues As ISelFullSelectedValues) As String
        Dim lErrorString As String = ""
        If iErrorValues IsNot Nothing AndAlso iErrorValues.Count > 0 Then
            lErrorString = com.sap.bi.et.selector.api.SELTexts.ValueNotInMasterData & cCOLON_SEPARATOR
            For Each lErrorValue As ISelFullSelectedValue In iErrorValues
                lErrorString &= lErrorValue.ValueLowExt & ";"
            Next
        End If
        Return lErrorString
    End Function

    Private Sub cbxValueHelp_DropDown(ByVal iSender As Object, ByVal iEvent As EventArgs) Handles cbxValueHelp.DropDown
        ' In case of Share, the ValueSets should be inserted as the first entry. 
        ' So, fill the combo box after the ValueSets.
        Try
            ' Display busy cursor.
            Me.Cursor = SelUIUtil.DisplayBusy
            RaiseContextNeeded()
            OnDropDown()
        Catch exp As Exception
            ' Any failure while filling the list is reduced to this message, and the cursor is
            ' still restored by Finally.
            com.sap.bi.et.selector.api.SELErrorHandler.ShowInformation("There were some problems while fetching Dropdown Values.")
        Finally
            ' Display normal cursor so that the combo box can be clicked on.
            Me.Cursor = SelUIUtil.DisplayDefault
        End Try
    End Sub

    Private Sub cbxValueHelp_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cbxValueHelp.LostFocus
        If pValidationRequired Then
            com.sap.bi.et.selector.BExSelectorDialog.SelUIUtil.ValidateTextString = CType(cbxValueHelp, ComboBox).Text
        End If
        ValidateValuesIfNeeded()
    End Sub


    Private Sub edtValueString_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles edtValueString.LostFocus
        ' Only an empty edit field changes the values here. Non-empty text is turned into values
        ' when Selections is read.
        If (edtValueString.Text Is Nothing) OrElse (Trim(edtValueString.Text) = String.Empty) Then
            If Not pValues Is Nothing Then
                pValues.Clear()
            End If
        End If
    End Sub

    Private Sub cbxValueHelp_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) _
    Handles cbxValueHelp.KeyDown
        ' Ctrl+T toggles texts and techKeys
        If iEvents.Control AndAlso (iEvents.KeyCode = Keys.K) Then
            ' Ctrl+K sets key display and Ctrl+T key with text. Each sets a fixed format rather
            ' than toggling.
            iEvents.Handled = True
            ChangeDisplayFormat(SELTPresentation.TechKey)
        ElseIf iEvents.Control AndAlso (iEvents.KeyCode = Keys.T) Then
            iEvents.Handled = True
            ChangeDisplayFormat(SELTPresentation.DispAttrAndKey)
        ElseIf (Not IsEditable) OrElse (Not IsEditSupported()) Then
            ' EDITING IS NOT ALLOWED IN EITHER BUSINESS AREA OR SHARING SCENARIO.
            ttDDControl.SetToolTip(cbxValueHelp, SELTexts.ManualEditingNotAllowed)
            ttDDControl.AutoPopDelay = cAUTO_POP_DELAY
            iEvents.Handled = True
            ' The keystroke is swallowed and focus moves to the button, so nothing typed reaches
            ' the combo and no validation follows.
            Me.pValidationRequired = False
            cmdValueHelp.Focus()
        ElseIf pDisplayMode = SelUIDisplayMode.Key OrElse pContext.AllowExternalInput Then
            ' SelectionChanged is raised on key down, before the typed character reaches the text.
            iEvents.Handled = False
            RaiseEvent SelectionChanged(Me)
        Else
            iEvents.Handled = True
            ttDDControl.SetToolTip(cbxValueHelp, SELTexts.ChangeToKeyMode)
            ttDDControl.AutoPopDelay = cAUTO_POP_DELAY
        End If
    End Sub

    Private Sub cbxValueHelp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cbxValueHelp.TextChanged
        ' This runs before the ignore check, so program refills also mark validation as pending.
        ' Every path that writes the text itself clears the flag again afterwards. Empty text
        ' clears the dirty mark; any other text sets it.
        pValidationRequired = True
        If IsHierEditable OrElse IsVarNodeToResolve Then
            If Not pIgnoreTextChangedEvent Then
                ' If Text is equal to Empty
                If CType(cbxValueHelp, ComboBox).Text = "" Then
                    SetDirty = False
                Else
                    SetDirty = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Only one source fills the list. History takes precedence over values, and values over
    ''' variables.
    ''' </summary>
    Private Sub OnDropDown()
        If Not pContext Is Nothing AndAlso Not pContext.SelectionObject Is Nothing Then
            If pContext.SelectionObject.AllowHistory Then
                FillHistoryValues()
            ElseIf CType(pContext.SelectionObject, ISelAttribute).AllowValues Then
                FillAllValues()
            ElseIf pContext.SelectionObject.AllowVariables Then
                FillAllVariables()
            End If
        End If
    End Sub

    Private Sub OnInvokeSelector()
        Dim lTooltip As String
        Dim lValues As ISelFullSelectedValues
        lValues = InvokeSelector()
        pValues = lValues
        If (pValues IsNot Nothing) AndAlso (pValues.Count > 0) Then
            SetComboDropDownStyle()
            SetTextForCombo(pValues)
            lTooltip = SelUIUtil.GetDisplayText(Nothing, pValues, SelUIDisplayMode.Text, ";", pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing)
            ' The tooltip is capped at 500 characters plus "...".
            If lTooltip.Length > 500 Then
                lTooltip = lTooltip.Substring(0, 500) & "..."
            End If
            ttDDControl.SetToolTip(cbxValueHelp, lTooltip)
            pValidationRequired = False
            errProvider.SetError(Me, "")
        Else
            ' An empty result shows only the blank entry and clears the text.
            FillPreSelectionEntries(pValues)
        End If
    End Sub

    Private Sub OnValueHelpButtonClick()
        RaiseContextNeeded()
        ' The check follows RaiseContextNeeded, so a ContextNeeded handler can set ContainsErrors
        ' and block the dialog.
        If Not ContainsErrors Then
            OnInvokeSelector()
        End If

    End Sub

#Region "INITIALIZE STUFF"

    Private Sub InitializeTexts()
        ttDDControl.SetToolTip(Me.cbxValueHelp, CType(Me.cbxValueHelp, ComboBox).Text)
        ttDDControl.SetToolTip(Me.edtValueString, Me.edtValueString.Text)
        ttDDControl.SetToolTip(Me.cmdValueHelp, SELTexts.InvokeSelectorToolTip)
        ttDDControl.SetToolTip(Me.picValueHelp, SELTexts.InvokeSelectorToolTip)
    End Sub

    Private Sub InitializeImages()
        Me.picValueHelp.Image = com.sap.bi.et.common.BExSharedImageList.SmallImageList.Images(14)
    End Sub

    Private Sub InitializeProperties()
        Me.SetComboDropDownStyle()
        pValidationRequired = False
    End Sub

    Private Sub InitHelp()
        Me.hlpSelDDControl.HelpNamespace = SELHelp.GetHelpForGeneralSelector
        Me.hlpSelDDControl.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Index)
    End Sub

#End Region

#Region "FILLCOMBO"

    Private Sub FillHistoryValues()
        Dim lRetCode As SELTProcessResult
        Dim lGetMetaData As ISelGetMetaData
        Dim lHier As ISelHierarchy
        If pContext.SelectionObject.IsHierarchyActive Then
            If pContext.ValueSource.SupportsHierHistory <> SELTSupport.Unsupported Then
                ' Hierarchy setting should be validated in variable screen.
                ' Get the selection object's active hierarchy.
                lHier = pContext.SelectionObject.ActiveHierarchy
                ' Hierarchy history is loaded and the list refilled only while that history is
                ' empty. Once loaded, the existing list is kept.
                If (pContext.ValueSource.HierHistory Is Nothing) OrElse (pContext.ValueSource.HierHistory.Count < 1) Then
                    lRetCode = pContext.ValueSource.LoadHierarchies(CType(pContext.SelectionObject, ISelAttribute).TechName, pContext.SelectionObject.Hierarchies)
                    If lRetCode <> SELTProcessResult.Success AndAlso lRetCode = SELTProcessResult.NotSupportedByBackend Then
                        'Load metadata from default valuesource
                        SelUIUtil.DefaultValueSource.LoadHierarchies(CType(pContext.SelectionObject, ISelAttribute).TechName, pContext.SelectionObject.Hierarchies)
                    End If
                    SelUIUtil.GetBestMatchedHierarchy(lHier, pContext.SelectionObject.Hierarchies, pContext.ValueSource)
                    pContext.ValueSource.LoadHierHistory(pContext.SelectionObject, lHier, SelUIUtil.GetDDFilterConditions(pContext))
                    FillDropDownEntries(pContext.ValueSource.HierHistory, lHier)
                End If
            End If
        Else
            If pContext.ValueSource.SupportsHistory <> SELTSupport.Unsupported Then
                ' Full support reads from the context's source, and Partial from the default value
                ' source.
                If pContext.ValueSource.SupportsHistory = SELTSupport.Full Then
                    lGetMetaData = pContext.ValueSource
                Else
                    lGetMetaData = SelUIUtil.DefaultValueSource
                End If
                lGetMetaData.LoadHistory(pContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, pContext), False)
                FillDropDownEntries(lGetMetaData.History, Nothing)
            End If
        End If
    End Sub

    'since, Share does not handle external variable. No need to adopt the input string/logic here.
    Private Sub AddValueSetToSelection(ByVal iValueSet As ISelPersonalValue, ByRef cEntry As SelComboBoxEntry)
        Dim lValues As ISelPersonalValues
        ' Only value-set entries expand. Their children are appended to pValues, which the index
        ' handler has just cleared, and the chosen entry takes over the combined combo text.
        If Not iValueSet Is Nothing AndAlso iValueSet.LowFlag = SELTPersValFlag.ValueSet Then
            lValues = pContext.ValueSource.LoadFavouriteChildren(pContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, pContext), iValueSet.ValueSetId)
            If Not lValues Is Nothing Then
                For Each lValue As ISelPersonalValue In lValues
                    pValues.Add(SELConvert.ToSelectedValue(lValue, pContext.SelectionObject, Nothing, False, False))
                Next
                SetTextForCombo(pValues)
                cEntry.Text = cbxValueHelp.Text
            End If
        End If
    End Sub

    Private Sub FillAllValues()
        Dim lGetMetaData As ISelGetMetaData
        If CType(pContext.SelectionObject, ISelAttribute).AllowValues AndAlso pContext.ValueSource.SupportsValues <> SELTSupport.Unsupported Then
            If pContext.ValueSource.SupportsValues = SELTSupport.Full Then
                lGetMetaData = pContext.ValueSource
            Else
                lGetMetaData = SelUIUtil.DefaultValueSource
            End If
            ' Loading is skipped once the context's value source already holds values.
            If (pContext.ValueSource.Values Is Nothing) Then
                lGetMetaData.LoadValues(pContext.SelectionObject, pContext.SelectionObject.SelectionConditions, pContext.SelectionObject.Attributes, False)
            End If
            InitDisplayMode()
            FillDropDownEntries(lGetMetaData.Values, Nothing)
        End If
    End Sub

    Private Sub FillAllVariables()
        Dim luRetCode As SELTSupport
        Dim lGetMetaData As ISelGetMetaData

        luRetCode = pContext.ValueSource.SupportsVariables

        If pContext.SelectionObject.AllowVariables AndAlso luRetCode <> SELTSupport.Unsupported Then
            If luRetCode = SELTSupport.Full Then
                lGetMetaData = pContext.ValueSource
            Else
                lGetMetaData = SelUIUtil.DefaultValueSource
            End If
            lGetMetaData.LoadVariables(pContext.SelectionObject)
            Dim lVariables As ISelVariables
            Dim lPreselection As SELTParameterSelection = SELTParameterSelection.eQuery
            Dim lAllowsMultipleVariables As Boolean
            With pContext.SelectionObject
                ' If any multiplicity equals 2, variables are filtered with eVarSOK; otherwise
                ' with eQuery.
                lAllowsMultipleVariables = (.ValueMultiplicity = 2 Or .RangeMultiplicity = 2 Or _
                                            .HierMultiplicity = 2)

                If lAllowsMultipleVariables Then
                    lPreselection = SELTParameterSelection.eVarSOK
                Else
                    lPreselection = SELTParameterSelection.eQuery
                End If
                lVariables = lGetMetaData.Variables
            End With

            InitDisplayMode()
            FillDropDownEntries(SelUIUtil.FilterVariables(pContext.SelectionObject.VariableType, lPreselection, lVariables, pContext.SelectionObject.IsDate, pContext.SelectionObject.IsVersion))
        End If
    End Sub

    ''' <summary>
    ''' An empty string means nothing is selected, and callers then skip restoring the selection.
    ''' </summary>
    Private Function GetSelectedItemKey() As String
        Dim currentSelection As String
        If Not Me.cbxValueHelp.SelectedItem Is Nothing Then
            currentSelection = CType(Me.cbxValueHelp.SelectedItem, SelComboBoxEntry).Key
        Else
            currentSelection = String.Empty
        End If
        Return currentSelection
    End Function
    ' Fill the Drop down entries for values type ValueStruct
    Private Sub FillDropDownEntries(ByVal iPersonalValues As ISelPersonalValues, Optional ByVal iHierarchy As ISelHierarchy = Nothing)
        Dim lEntry As SelComboBoxEntry
        Dim lValue As ISelFullSelectedValue
        Dim currentSelection As String
        ' The key is captured before Items.Clear, which drops the selection.
        currentSelection = GetSelectedItemKey()

        cbxValueHelp.Items.Clear()
        For Each lPersValue As ISelPersonalValue In iPersonalValues
            lEntry = New SelComboBoxEntry
            lEntry.Key = lPersValue.Key
            If lPersValue.LowFlag <> SELTPersValFlag.ValueSet Then
                lValue = SELConvert.ToSelectedValue(lPersValue, pContext.SelectionObject, iHierarchy, pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue)
                lEntry.Value = lValue
                lEntry.Text = SelUIUtil.GetSingleValueDisplayText(lValue, pDisplayMode, pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, pContext.ExecutionMode, Nothing)
                lEntry.DisplayKey = SelUIUtil.GetSingleValueDisplayText(lValue, SelUIDisplayMode.Key, pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, pContext.ExecutionMode, Nothing)
            Else
                ' If ValueSet, store it as the value, so that it can be retrieved later for highlighting.
                lEntry.Value = lPersValue
                lEntry.Text = lPersValue.DisplayText
            End If
            cbxValueHelp.Items.Add(lEntry)
        Next
        ' Pre-select the pre-selections entry.
        FillPreSelectionEntries(pPreSelections)
        If currentSelection <> String.Empty Then
            ' For some un-known reasons we override the selected text.
            ' So select the EXACT item in the drop down.
            SelectItemByKey(currentSelection)
        End If
    End Sub

    Private Sub SelectItemByKey(ByVal iKey As String)
        Dim entry As SelComboBoxEntry
        For Each entry In Me.cbxValueHelp.Items
            If entry.Key = iKey Then
                ' The items were just cleared or rebuilt, so setting SelectedItem changes the
                ' index and raises cbxValueHelp_SelectedIndexChanged. That rebuilds pValues and
                ' raises SelectionChanged. If no key matches, nothing is selected.
                Me.cbxValueHelp.SelectedItem = entry
                Exit Sub
            End If
        Next
    End Sub

    'since, Share does not handle external variable. No need to adopt the input string/logic here.
    Private Sub FillPreSelectionEntries(ByVal iValues As ISelFullSelectedValues, Optional ByVal iSelectThisValue As Boolean = False)
        Dim lFound As Boolean = False
        Dim lgShouldAddEntries As Boolean = True
        Dim lEntry As SelComboBoxEntry
        Dim lGuiEntry As SelComboBoxEntry
        Dim lOriginalEntry As SelComboBoxEntry
        If Me.cbxValueHelp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList Then
            ' set empty entry in combo box
            lEntry = New SelComboBoxEntry
            lEntry.Key = cNOVALUE
            lEntry.Text = String.Empty
            lEntry.Value = String.Empty
            If Me.cbxValueHelp.Items.Count > 0 Then
                Me.cbxValueHelp.Items.Insert(0, lEntry)
            Else
                Me.cbxValueHelp.Items.Add(lEntry)
            End If
        End If
        If iValues Is Nothing OrElse iValues.Count < 1 Then
            ' No values. Show just the empty entry.
            If (Me.cbxValueHelp.Text <> String.Empty) Then
                Me.cbxValueHelp.Text = String.Empty
            End If
            Exit Sub
        ' If cmb box has values and the first selected value is an exclude entry or value is a non parseable value
        ' fill the value in the textbox.
        ElseIf iValues(0).LowFlag = SELTLowHighFlag.NonParsedValue Then
            ' first value is an exclude/non parseable value. Make it the screen selection.
            ' Because cMG doesn't handle presel options with mixed includes and excludes 
            lEntry = New SelComboBoxEntry()
            lEntry.Key = SELConvert.ToSelectedValueKey(iValues(0))
            lEntry.Value = iValues(0)
            lEntry.Text = SelUIUtil.GetSingleValueDisplayText(iValues(0), pDisplayMode, False, False, SELTExecutionMode.Undefined, Nothing)
            ' Se the flag so that this entry gets selected.
            lFound = True

        Else
            Dim lPersVal As ISelPersonalValue
            'fill the value in the drop down list.
            'convert only first selected value.
            lPersVal = SELConvert.ToPersonalValue(iValues(0), pContext.SelectionObject.IsCompoundCharacteristic)
            lEntry = New SelComboBoxEntry
            ' With several values the key is cPRESEL and lFound stays False. No existing entry is
            ' matched in that case, so the entry is always added.
            If iValues.Count > 1 Then
                lEntry.Key = cPRESEL
            ElseIf Not lPersVal Is Nothing Then
                lEntry.Key = lPersVal.Key
                ' Se the flag so that this entry gets selected.
                lFound = True
            Else
                lEntry.Key = ""
                lFound = True
            End If

            ' Dummy value in the case of edit field.
            lEntry.Value = iValues
            ' Set tooltip
            Dim lHiddenText As String = Nothing
            Dim lTooltip As String
            lTooltip = SelUIUtil.GetDisplayText(lHiddenText, iValues, pDisplayMode, ";", pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, pContext.ExecutionMode, Nothing)
            ' The display text is capped at 500 characters plus "...". For example, 620 characters
            ' become 503.
            If lTooltip.Length > 500 Then
                lTooltip = lTooltip.Substring(0, 500) & "..."
            End If
            lEntry.Text = lTooltip
            ' Resize the hidden text too.
            If lHiddenText.Length > 500 Then
                lHiddenText = lHiddenText.Substring(0, 500) & "..."
            End If
            lEntry.DisplayKey = lHiddenText
            If Me.pContext.AllowExternalInput Then
                lEntry.ForceKeyDisplay = True
            End If
        End If

        ' Check if there is such a selection already. 
        If lFound Then
            For Each lGuiEntry In Me.cbxValueHelp.Items
                ' Keys are compared after trimming. A match means the list already holds this
                ' selection, so the new entry is not inserted.
                If lGuiEntry.Key.Trim() = lEntry.Key.Trim() Then
                    lOriginalEntry = lGuiEntry
                    lgShouldAddEntries = False
                    Exit For
                End If
            Next
        End If
        If lgShouldAddEntries Then
            If Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown Then
                If Me.cbxValueHelp.Items.Count > 0 Then
                    Me.cbxValueHelp.Items.Insert(0, lEntry)
                Else
                    Me.cbxValueHelp.Items.Add(lEntry)
                End If
            ElseIf Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList Then
                If Me.cbxValueHelp.Items.Count > 1 Then
                    Me.cbxValueHelp.Items.Insert(1, lEntry)
                Else
                    Me.cbxValueHelp.Items.Add(lEntry)
                End If
            End If
        End If
        ' The entry replaces the matched original and is selected. It ends up at the end of the
        ' list when an original was removed, because it was never inserted.
        If iSelectThisValue Then
            Me.cbxValueHelp.Items.Remove(lOriginalEntry)
            If Not Me.cbxValueHelp.Items.Contains(lEntry) Then
                Me.cbxValueHelp.Items.Add(lEntry)
            End If
            Me.cbxValueHelp.SelectedItem = lEntry
        End If
    End Sub

    ' Fill the Drop down entries for values type ValueStruct
    Private Sub FillDropDownEntries(ByVal iValues As ISelSelectionValues, Optional ByVal iHierarchy As ISelHierarchy = Nothing)
        Dim lEntry As SelComboBoxEntry
        Dim i As Integer = 0
        ' At most cMAX_HISTORY_COUNT entries are listed; longer input is truncated.
        Dim lLastHistoryEntry As Integer = cMAX_HISTORY_COUNT
        Dim lText As String

        cbxValueHelp.Items.Clear()

        If iValues.Count < lLastHistoryEntry Then
            lLastHistoryEntry = iValues.Count
        End If

        For i = 0 To lLastHistoryEntry - 1
            Dim lSelectionValue As ISelSelectionValue
            lSelectionValue = iValues.Item(i)
            lEntry = New SelComboBoxEntry()
            lEntry.Key = lSelectionValue.InternalValue
            ' Len returns 0 for Nothing, so both missing and empty display texts fall back to the
            ' quoted tech name.
            If Not Len(lSelectionValue.DisplayText) >= 1 Then
                lText = "'" & lSelectionValue.TechName & "'"
            Else
                lText = lSelectionValue.DisplayText
            End If
            lEntry.Text = SelUIGlobal.DisplayText(lSelectionValue.InternalValue, lText, pDisplayMode, False)
            lEntry.Value = SELConvert.ToSelectedValue(lSelectionValue, CType(pContext.SelectionObject, ISelAttribute).TechName, SELTOperatorType.Undefined, SELTSignType.Undefined)
            Me.cbxValueHelp.Items.Add(lEntry)
        Next i
        ' Pre-select the pre-selections entry.
        FillPreSelectionEntries(pPreSelections)
    End Sub

    Private Sub FillDropDownEntries(ByVal iVariables As ISelVariables)
        Dim lEntry As SelComboBoxEntry
        Dim i As Integer = 0
        Dim lLastHistoryEntry As Integer = cMAX_HISTORY_COUNT
        Dim lValue As ISelFullSelectedValue
        Dim currentSelection As String
        currentSelection = GetSelectedItemKey()

        cbxValueHelp.Items.Clear()
        If iVariables.Count < lLastHistoryEntry Then lLastHistoryEntry = iVariables.Count
        For i = 0 To lLastHistoryEntry - 1
            Dim lVariable As ISelVariable
            lVariable = iVariables(i)
            lEntry = New SelComboBoxEntry()
            lValue = SELConvert.ToSelectedValue(lVariable, Nothing, pContext.SelectionObject, SELTOperatorType.Undefined, SELTSignType.Undefined)
            lEntry.Key = SELConvert.ToSelectedValueKey(lValue)
            lEntry.Value = lValue
            lEntry.Text = SelUIUtil.GetSingleValueDisplayText(lValue, pDisplayMode, False, False, SELTExecutionMode.Undefined, Nothing)
            Me.cbxValueHelp.Items.Add(lEntry)
        Next i
        ' Pre-select the pre-selections entry.
        FillPreSelectionEntries(pPreSelections)
        If currentSelection <> String.Empty Then
            SelectItemByKey(currentSelection)
        End If
    End Sub

#End Region

#Region "Context Changed"

    ''' <summary>
    ''' A Nothing context only clears the values. Otherwise metadata is loaded once per selection
    ''' object, because loading again would repeat backend calls.
    ''' </summary>
    Private Sub OnContextChanged()
        Dim lRetCode As SELTProcessResult
        Dim bIsInputReady As Boolean
        If pContext Is Nothing Then
            If Not pValues Is Nothing Then
                pValues.Clear()
            End If
        Else
            ' call load metadata on context.selectionObject only if its metadata is not loaded previously
            ' as if the object is loaded, IS will also get loaded , resulting in backend calls 
            ' which is not required again
            If Not CType(pContext.SelectionObject, ISelAttribute).MetaDataLoaded Then
                'Input should not be complete for InfoObject while loading
                If pContext.SelectionObject.IsInVariableScreen And Not CType(pContext.SelectionObject, ISelAttribute).AllowValueHelp Then
                    bIsInputReady = True
                End If
                lRetCode = pContext.ValueSource.LoadInfoObject(CType(pContext.SelectionObject, ISelAttribute).TechName, pContext.SelectionObject)
                'Set input to complete, To show value help icon again
                If bIsInputReady Then CType(pContext.SelectionObject, ISelAttribute).AllowValueHelp = False
                'Load metadata from default valuesource
                If lRetCode <> SELTProcessResult.Success AndAlso lRetCode = SELTProcessResult.NotSupportedByBackend Then
                    SelUIUtil.DefaultValueSource.LoadInfoObject(CType(pContext.SelectionObject, ISelAttribute).TechName, pContext.SelectionObject)
                End If

                ' Full support loads settings from the context's source and Partial from the
                ' default source; Unsupported loads none.
                If pContext.ValueSource.SupportsSettings = SELTSupport.Full Then
                    pContext.ValueSource.LoadSettings(pContext.SelectionObject)
                ElseIf pContext.ValueSource.SupportsSettings = SELTSupport.Partial Then
                    SelUIUtil.DefaultValueSource.LoadSettings(pContext.SelectionObject)
                End If
            End If
            'Check AllowValueHelp at Xcelcius end
            If (CType(pContext.SelectionObject, ISelAttribute)).AllowValueHelp Then
                Me.edtValueString.Visible = False
                Me.cbxValueHelp.Visible = True
                Me.cmdValueHelp.Visible = True
                Me.picValueHelp.Visible = True
                ' The picture sits over the value-help button (designer positions 109,2 and
                ' 107,0), so it must stay in front to receive clicks.
                Me.picValueHelp.BringToFront()
            Else
                Me.edtValueString.Visible = True
                Me.cbxValueHelp.Visible = False
                Me.cmdValueHelp.Visible = False
                Me.picValueHelp.Visible = False
            End If

            InitDisplayMode()
            ' Pre-selections are only refreshed from the context when it holds more than one
            ' value.
            If Not pContext.Selections Is Nothing AndAlso pContext.Selections.Count > 1 Then
                CopySelections(pContext.Selections, pPreSelections)
            End If
            pValues = pContext.Selections
            ' The style must be set before refreshing, because FillPreSelectionEntries adds the
            ' blank entry only in DropDownList mode.
            SetComboDropDownStyle()
            RefreshSelections()
        End If
    End Sub

    ''' <summary>
    ''' The display mode precedence is the context DisplayFormat, then the user-set presentation,
    ''' then the object's own presentation type.
    ''' </summary>
    Private Sub InitDisplayMode()
        If CType(pContext.SelectionObject, ISelAttribute).UserSetPresentationType = SELTPresentation.Undefined Then
            pDisplayMode = SelUIUtil.ToUIDisplayMode(CType(pContext.SelectionObject, ISelAttribute).PresentationType)
        Else
            pDisplayMode = SelUIUtil.ToUIDisplayMode(CType(pContext.SelectionObject, ISelAttribute).UserSetPresentationType)
        End If
        If pContext.DisplayFormat <> SELTPresentation.Undefined Then
            pDisplayMode = SelUIUtil.ToUIDisplayMode(pContext.DisplayFormat)
        End If
    End Sub

    ''' <summary>
    ''' An empty or Nothing source sets the target to Nothing, not to an empty collection. An
    ''' existing target object is cleared and refilled, so source and target must be different
    ''' collections.
    ''' </summary>
    Private Sub CopySelections(ByVal iFromSel As ISelFullSelectedValues, ByRef iToSel As ISelFullSelectedValues)
        If iFromSel IsNot Nothing AndAlso iFromSel.Count > 0 Then
            If iToSel Is Nothing Then
                iToSel = New SelSelectedValues("dummy")
            Else
                iToSel.Clear()
            End If
            For Each lFromValue As ISelFullSelectedValue In iFromSel
                iToSel.Add(lFromValue)
            Next
        Else
            iToSel = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Non-empty values are pushed to the context and shown. Otherwise pValues becomes a fresh
    ''' empty collection and both fields are cleared. Either way, pending validation is dropped
    ''' because the text now matches the values.
    ''' </summary>
    Private Sub RefreshSelections()
        If (pValues IsNot Nothing) AndAlso (pValues.Count > 0) Then
            pContext.Selections = pValues
            If Not CType(pContext.SelectionObject, ISelAttribute).AllowValueHelp Then
                If pContext.AllowExternalInput Then
                    ' With external input the text box always shows keys, whatever the display
                    ' mode.
                    edtValueString.Text = SelUIUtil.GetDisplayText(Nothing, pContext.Selections, SelUIDisplayMode.Key, ";", pContext.SelectionObject.IsCompoundCharacteristic, _
                    pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing)
                Else
                    edtValueString.Text = SelUIUtil.GetDisplayText(Nothing, pContext.Selections, pDisplayMode, ";", pContext.SelectionObject.IsCompoundCharacteristic, _
                    pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing)
                End If
            Else
                SetTextForCombo(pContext.Selections)
            End If
        Else
            pValues = New SelSelectedValues("dummy")
            SetTextForCombo(pValues)
            edtValueString.Text = String.Empty
        End If
        pValidationRequired = False
    End Sub

    Private Sub SetTextForCombo(ByVal iValues As ISelFullSelectedValues)
        ' Program-driven refills must not mark a hierarchy variable dirty. TextChanged still sets
        ' pValidationRequired, so callers reset that flag afterwards (RefreshSelections,
        ' OnInvokeSelector, the index handler).
        pIgnoreTextChangedEvent = True
        ' The entry built below keeps this collection as its Value. Selecting that entry runs
        ' cbxValueHelp_SelectedIndexChanged, which clears pValues before re-adding the entry's
        ' values. The entry therefore needs its own collection in pPreSelections rather than
        ' pValues itself.
        CopySelections(iValues, pPreSelections)
        FillPreSelectionEntries(pPreSelections, True)
        pIgnoreTextChangedEvent = False
    End Sub

    ''' <summary>
    ''' Validation runs only while text changed since the last refresh or pick. Text containing "{"
    ''' inside a parent named BExVarScreen always forces it. Empty text clears the values and any
    ''' error without asking the value source.
    ''' </summary>
    Private Sub ValidateValuesIfNeeded()
        Dim lInvalidValues As ISelFullSelectedValues
        Dim lErrorString As String
        Dim lWarningString As String
        If cbxValueHelp.Text.Contains("{") And Parent.Name = "BExVarScreen" Then
            pValidationRequired = True
        End If
        If pValidationRequired Then
            If (cbxValueHelp.Text Is Nothing) OrElse (Trim(cbxValueHelp.Text) = String.Empty) Then
                If Not pValues Is Nothing Then
                    pValues.Clear()
                End If
                errProvider.SetError(Me, "")
                Exit Sub
            End If

            ' ValidateUserEntries defaults to False. In that case the text is parsed locally by
            ' FillComboTextSelections and never checked against master data.
            If Not ValidateUserEntries Then
                FillComboTextSelections()
                Exit Sub
            End If
            If Not pValues Is Nothing Then
                pValues.Clear()
            End If

            ' A text captured in SelUIUtil.ValidateTextString when focus left or Selections was
            ' read takes precedence over the current combo text. It is stored through the type,
            ' not per control.
            If SelUIUtil.ValidateTextString = "" Or SelUIUtil.ValidateTextString = String.Empty Then
                ' Valid entries are written into pValues and rejected ones into lInvalidValues;
                ' lErrorString is rebuilt below from lInvalidValues.
                pContext.ValueSource.ValidateInputString(cbxValueHelp.Text, pContext.SelectionObject, pContext.SelectionObject.ActiveHierarchy, pValues, lInvalidValues, lErrorString)
            Else
                pContext.ValueSource.ValidateInputString(SelUIUtil.ValidateTextString, pContext.SelectionObject, pContext.SelectionObject.ActiveHierarchy, pValues, lInvalidValues, lErrorString)
            End If
            ' Check for NonExistent master data and allow users to accept or reject such values.
            If pCheckAndAllowUserData Then
                'Collect the warning string from lInvalidValues.
                lWarningString = GetWarningString(lInvalidValues)
                pValidationRequired = False

                If Not lWarningString = "" Then
                    ' In variable mode the values are kept after the warning. In report or
                    ' undefined mode they are kept only when a non-existing-values flag is set and
                    ' the data type is NUMC or CHAR; otherwise they are dropped after the error
                    ' box. Other modes keep nothing and show nothing.
                    If pContext.ExecutionMode = SELTExecutionMode.VariableMode Then
                        SELErrorHandler.ShowWarning(lWarningString, "", "")
                        'The user wants to retain the value. Add the values in lInvalidValues to Valid set, pValues
                        For Each lValues As ISelFullSelectedValue In lInvalidValues
                            pValues.Add(lValues)
                        Next
                    ElseIf pContext.ExecutionMode = SELTExecutionMode.ReportMode Or pContext.ExecutionMode = SELTExecutionMode.Undefined Then

                        If SelUIDialog.IsNonExisitngMasterDataValuesSupported OrElse IsNonExisitngMasterDataValuesSupported Then
                            If pContext.SelectionObject.DataType = "NUMC" Or pContext.SelectionObject.DataType = "CHAR" Then
                                SELErrorHandler.ShowWarning(lWarningString, "", "")
                                'The user wants to retain the value. Add the values in lInvalidValues to Valid set, pValues
                                For Each lValues As ISelFullSelectedValue In lInvalidValues
                                    pValues.Add(lValues)
                                Next
                            Else
                                SELErrorHandler.ShowError(lWarningString, "", "")
                            End If
                        Else
                            SELErrorHandler.ShowError(lWarningString, "", "")
                        End If
                    End If
                    ' Refresh the screen with new values.
                    RefreshSelections()
                    Exit Sub
                End If
            End If

            ' Collect the error string from lInvalidValues.
            lErrorString = GetErrorString(lInvalidValues)

            ' While an error text is set, ShowSelector returns False. The text is selected so the
            ' user can retype it directly.
            If Not lErrorString = "" Then
                ' Set the error.
                cbxValueHelp.Select(0, Me.cbxValueHelp.Text.Length)
                errProvider.SetIconAlignment(Me, ErrorIconAlignment.MiddleRight)
                ' The negative padding draws the icon 30 pixels inside the right edge of the
                ' control rather than beside it.
                errProvider.SetIconPadding(Me, -30)
                errProvider.SetError(Me, lErrorString)
                pValidationRequired = False
            Else
                ' Reset the error. This is required when the user presses OK
                ' without changing anything.
                pValidationRequired = False
                errProvider.SetError(Me, "")
                RefreshSelections()
            End If
        End If
    End Sub

#End Region

#Region "SelectorInvocation"

    ''' <summary>
    ''' The dialog works on a copy of the current values. When it is cancelled, pValues itself is
    ''' returned unchanged.
    ''' </summary>
    Private Function InvokeSelector() As ISelFullSelectedValues
        Dim lSelectionDialog As SelUIDialog
        lSelectionDialog = New SelUIDialog
        Dim lValues As ISelFullSelectedValues
        Dim lReturnValues As ISelFullSelectedValues
        Dim lErrorString As String
        If Not pValues Is Nothing AndAlso pValues.Count > 0 Then
            CopySelections(pValues, lValues)
            ' Ok, user did not change anything, so give him the opportunity to invoke the
            ' selector with the current values.
            ' Check if validation is required. Validate gets done only if editing is allowed
            ' in the relevant section (business area or sharing)
            If pValidationRequired AndAlso Not lValues Is Nothing AndAlso IsEditSupported() AndAlso IsEditable AndAlso Not IsHierEditable Then
                If (SelUIUtil.ValidateTextString = "" Or SelUIUtil.ValidateTextString = String.Empty) Then
                    pContext.ValueSource.ValidateInputString(cbxValueHelp.Text, pContext.SelectionObject, pContext.SelectionObject.ActiveHierarchy, lValues, lReturnValues, lErrorString)
                Else
                    pContext.ValueSource.ValidateInputString(SelUIUtil.ValidateTextString, pContext.SelectionObject, pContext.SelectionObject.ActiveHierarchy, lValues, lReturnValues, lErrorString)
                End If
            End If
            If Not lReturnValues Is Nothing Then
                For Each lValue As ISelFullSelectedValue In lReturnValues
                    ' Rejected values are still handed to the dialog depending on their operator.
                    ' EQ/NE go in only with CheckAndAllowUserData, CP/NP only when the context
                    ' allows contains patterns, and every other operator always.
                    If lValue.ValueOperator.Equals("EQ") Or lValue.ValueOperator.Equals("NE") Then
                        If pCheckAndAllowUserData Then
                            lValues.Add(lValue)
                        End If
                    ElseIf lValue.ValueOperator.Equals("CP") Or lValue.ValueOperator.Equals("NP") Then
                        If pContext.AllowContainsPattern Then
                            lValues.Add(lValue)
                        End If
                    Else
                        lValues.Add(lValue)
                    End If
                Next
            End If
            lSelectionDialog.Selections = lValues
        End If

        ' The dialog is opened in value-help start mode.
        pContext.SelectionObject.StartMode = SELTStartMode.ValueHelp
        lSelectionDialog.SelectorContext = pContext
        ' The dialog reads this flag through its type, so the value from this control replaces
        ' whatever another control set before.
        SelUIDialog.IsNonExisitngMasterDataValuesSupported = IsNonExisitngMasterDataValuesSupported
        If lSelectionDialog.ShowSelector Then
            If (IsHierEditable) Then
                Me.SetDirty = False
            End If
            InvokeSelector = lSelectionDialog.Selections
        Else
            InvokeSelector = pValues
        End If
    End Function

#End Region

#Region "UTILITIES"

    ' CASE: When Sorted = TRUE in case of freeform alphanumerical editing.
    ' In the actual selector dialog more than one complex selection can be created
    ' which requires the usage of ';' as the value separator sign. Since the edit 
    ' field is disabled in this case we display the text as concatenated string
    ' build with the displaymode. This prevents at least the sorting of the keys
    ' and gives the text and key concatenated (if any).
    ' Complex selections are no more supported by Query Dialogs, anyway.
    Private Sub FillTextSelections()
        Dim lNewValue As ISelFullSelectedValue
        If pValues IsNot Nothing Then
            pValues.Clear()
        Else
            pValues = New SelSelectedValues("dummy")
        End If

        If Not edtValueString.Text Is Nothing AndAlso edtValueString.Text <> String.Empty Then
            lNewValue = New SelSelectedValue()
            With lNewValue
                .InfoObjectName = CType(pContext.SelectionObject, ISelAttribute).TechName
                .LowFlag = SELTLowHighFlag.InternalValue
                Dim lTemp As String = edtValueString.Text
                .ValueLowExt = lTemp
                .ValueLowExtNC = lTemp
                .ValueLowInt = lTemp
                .ValueLowIntNC = lTemp
                .ValueLowText = lTemp
                .ValueOperator = SELConvert.ToAbap(SELTOperatorType.Undefined)
                .ValueSign = SELConvert.ToAbap(SELTSignType.Undefined)
            End With
            pValues.Add(lNewValue)
        End If

    End Sub

    ''' <summary>
    ''' The text is split on ";". rangeMultiplicity is True only when RangeMultiplicity is None, and
    ''' valueMultiplicity is True unless ValueMultiplicity is AtLeastOneMore.
    ''' </summary>
    Private Sub FillComboTextSelections()

        Dim lText As String = String.Empty
        Dim rangeMultiplicity As Boolean = False
        Dim valueMultiplicity As Boolean = False
        If Not pValues Is Nothing Then
            pValues.Clear()
        End If

        If cbxValueHelp.Text IsNot Nothing AndAlso cbxValueHelp.Text <> String.Empty Then
            If (Me.SelectorContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.None) Then
                rangeMultiplicity = True
            Else
                rangeMultiplicity = False
            End If

            If (Me.SelectorContext.SelectionObject.ValueMultiplicity <> SELTMultiplicity.AtLeastOneMore) Then
                valueMultiplicity = True
            Else
                valueMultiplicity = False
            End If
            pValues = SELConvert.ToSelectedValues(cbxValueHelp.Text, pContext.SelectionObject, ";", rangeMultiplicity, valueMultiplicity)
            If pContext.AllowExternalInput Then
                'for free form editing
                'generate the key here for Display
                lText = SelUIUtil.GetDisplayText(Nothing, pValues, SelUIDisplayMode.Key, ";", pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing)
            Else
                lText = SelUIUtil.GetDisplayText(Nothing, pValues, pDisplayMode, ";", pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing)
            End If
            ' The text is rewritten in normalized form only when it differs, and the index event
            ' raised by that write is suppressed.
            If Not cbxValueHelp.Text = lText Then
                pHandleSelectedIndexChangedEvent = False
                cbxValueHelp.Text = lText
            End If
        End If
        'Setting tool tip
        ttDDControl.SetToolTip(cbxValueHelp, SelUIUtil.GetDisplayText(Nothing, pValues, SelUIDisplayMode.Text, ";", pContext.SelectionObject.IsCompoundCharacteristic, pContext.SelectionObject.UseConcatenatedValue, SELTExecutionMode.Undefined, Nothing))

    End Sub


    ''' <summary>
    ''' The combo is typeable when editable with external input allowed, or when editable, in key
    ''' display mode and IsEditSupported. In all other cases, including no context, it is a fixed
    ''' list.
    ''' </summary>
    Private Sub SetComboDropDownStyle()
        If Not pContext Is Nothing AndAlso IsEditable AndAlso pContext.AllowExternalInput Then
            cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf pContext Is Nothing Then
            cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            If (Not IsEditable) OrElse (pDisplayMode <> SelUIDisplayMode.Key) OrElse (Not IsEditSupported()) Then
                cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList
            Else
                cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no context, or with a hierarchy multiplicity above None, editing depends solely on
    ''' IsHierEditable. Otherwise it is always supported.
    ''' </summary>
    Private Function IsEditSupported() As Boolean
        ' NULL Context means External, the Test Dialog is invoked from TSM 
        If pContext Is Nothing OrElse pContext.SelectionObject.HierMultiplicity > SELTMultiplicity.None Then
            If IsHierEditable Then
                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function

#End Region

#Region "INTERFACEPROPERTIES"

    ''' <summary>
    ''' Reading this property has side effects. It may validate, set the error icon or rebuild
    ''' pValues from the text, and it never returns Nothing.
    ''' </summary>
    Public Property Selections() As ISelFullSelectedValues Implements ISelSelector.Selections
        Get
            If Not pContext Is Nothing AndAlso Not CType(pContext.SelectionObject, ISelAttribute).AllowValueHelp Then
                ' For external tools (ISelSelector instances), the selections are given out as 
                ' label = text selections.
                FillTextSelections()
            Else
                If pValidationRequired Then
                    SelUIUtil.ValidateTextString = CType(cbxValueHelp, ComboBox).Text
                End If
                ValidateValuesIfNeeded()
            End If
            If Not pValues Is Nothing Then
                Return pValues
            Else
                ' Avoid Nothing for external calls
                Return SelUIUtil.ConvertSelections(New SelUISelection)
            End If
        End Get
        Set(ByVal iValue As ISelFullSelectedValues)

            ' The setter needs SelectorContext to be set first whenever iValue is non-empty,
            ' because RefreshSelections writes into pContext.Selections.
            If Not iValue Is Nothing AndAlso iValue.Count > 0 Then
                CopySelections(iValue, pPreSelections)
            End If
            pValues = iValue
            RefreshSelections()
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

    Public Property IsHierEditable() As Boolean
        Get
            Return pIsHierEditable
        End Get
        Set(ByVal iValue As Boolean)
            pIsHierEditable = iValue
        End Set
    End Property

    Public Property IsVarNodeToResolve() As Boolean
        Get
            Return pVarNodeToResolve
        End Get
        Set(ByVal iValue As Boolean)
            pVarNodeToResolve = iValue
        End Set
    End Property

    ''' <summary>
    ''' The late-bound call goes through Tag. Any failure, including a Nothing Tag or a missing
    ''' member, is ignored, so the dirty mark is set only when the host stored a matching object in
    ''' Tag.
    ''' </summary>
    Private WriteOnly Property SetDirty() As Boolean
        Set(ByVal iValue As Boolean)
            Try
                Me.Tag.nVariable.IsDirty = iValue
            Catch lException As Exception
                'Nothing.
            End Try
        End Set
    End Property


    Public Property ContainsErrors() As Boolean
        Get
            Return pContainsErrors
        End Get
        Set(ByVal iValue As Boolean)
            pContainsErrors = iValue
        End Set
    End Property

    ''' <summary>
    ''' Only a different instance triggers a reload. Assigning the same context again does not
    ''' refresh the control.
    ''' </summary>
    Public Property SelectorContext() As ISelContext Implements ISelSelector.SelectorContext
        Get
            Return pContext
        End Get
        Set(ByVal iValue As ISelContext)
            If Not Object.ReferenceEquals(pContext, iValue) Then
                pContext = iValue
                OnContextChanged()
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

    ' CONTROL IS NOT READY TO BE INVOKED BEFORE THE SELECTION VALUES ARE VALIDATED.
    Public Function ShowSelector() As Boolean Implements ISelSelector.ShowSelector
        ' Nothing is shown here; the result only reports whether the error icon currently holds
        ' text.
        Dim sError As String
        sError = errProvider.GetError(Me)
        If sError IsNot Nothing AndAlso Trim(sError) <> "" Then
            Return False
        End If
        Return True
    End Function

#Region "INTERFACEEVENTS"

    Public Shadows Event SelectionChanged As ISelSelector.SelectionChangedEventHandler Implements ISelSelector.SelectionChanged
    Public Shadows Event ContextNeeded As ISelSelector.ContextNeededEventHandler Implements ISelSelector.ContextNeeded

#End Region

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' The format is stored in the context so later InitDisplayMode calls keep it, since
    ''' DisplayFormat outranks the object's settings.
    ''' </summary>
    Public Sub ChangeDisplayFormat(ByVal iFormat As SELTPresentation) Implements ISelSelector.ChangeDisplayFormat
        pContext.DisplayFormat = iFormat
        pDisplayMode = SelUIUtil.ToUIDisplayMode(iFormat)
        SetComboDropDownStyle()
        RefreshSelections()
    End Sub

#End Region

#Region "LOCAL PROPERTIES"

    Friend Property CheckAndAllowUserData() As Boolean
        Get
            Return pCheckAndAllowUserData
        End Get
        Set(ByVal iValue As Boolean)
            pCheckAndAllowUserData = iValue
        End Set
    End Property

    ''' <summary>
    ''' The name is copied to the combo box, the button and the text box, but not to the picture.
    ''' Callers holding a UserControl reference reach only the base property and skip this copying.
    ''' </summary>
    Public Overloads Property AccessibleName() As String
        Get
            Return MyBase.AccessibleName
        End Get
        Set(ByVal Value As String)
            MyBase.AccessibleName = Value
            If Not cbxValueHelp Is Nothing Then
                cbxValueHelp.AccessibleName = Value
            End If
            If Not cmdValueHelp Is Nothing Then
                cmdValueHelp.AccessibleName = Value
            End If
            If Not edtValueString Is Nothing Then
                edtValueString.AccessibleName = Value
            End If
        End Set
    End Property

    Public Property Sorted() As Boolean
        Get
            'read the value from combo box.
            Return cbxValueHelp.Sorted
        End Get
        Set(ByVal iValue As Boolean)
            'store the sort property in combo box.
            cbxValueHelp.Sorted = iValue
        End Set
    End Property

    ''' <summary>
    ''' ValidateValuesIfNeeded accepts non-existing values when either this flag or the dialog's
    ''' shared flag is set.
    ''' </summary>
    Public Property IsNonExisitngMasterDataValuesSupported() As Boolean Implements ISelSelector.IsNonExisitngMasterDataValuesSupported
        Set(ByVal Value As Boolean)
            var_IsNonExisitngMasterDataValuesSupported = Value
        End Set
        Get
            Return var_IsNonExisitngMasterDataValuesSupported
        End Get
    End Property

#End Region

End Class
