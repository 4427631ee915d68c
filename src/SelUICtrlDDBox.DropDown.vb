Imports System.ComponentModel
Imports com.sap.bi.et.selector.api
Imports com.sap.bi.et.common

''' <summary>
''' SelUICtrlDDBox is a UserControl to activate the value help UI. SelUICtrlDDBox contains a read only Combobox 
''' which contians the selected value, the history of values for the selected infoobject and Preselection values.
''' It has a 'next to combo' button which pops up the SelUIDialog. The selected values after being processed by the 
''' SelUIDialog are put in the combobox for representation to the user. 
''' </summary>
''' <remarks> </remarks>
Partial Public Class SelUICtrlDDBox
    Implements ISelSelector

#Region "Constant and Member variables"

    ' Height of the one-row control: the value help button is cMAX_HEIGHT square at x=107 of 128.
    Private Const cMAX_HEIGHT As Integer = 21
    ' Milliseconds a key-press hint stays on the combo.
    Private Const cAUTO_POP_DELAY As Integer = 5000
    ' Keys of the blank entry and of a multi-value preselection entry; no value key looks like them.
    Private Const cNOVALUE As String = "#NOVALUE#"
    Private Const cPRESEL As String = "#PRESEL#"
    Private Const cCOLON_SEPARATOR As String = " : "
    ' Most values or variables listed in the drop-down.
    Private Const cMAX_HISTORY_COUNT As Integer = 10

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Clear SELDataCache"

    ''' <summary>
    ''' Clears the SELDataCache
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearAllCache()
        'Clear internal cache
        SELDataCache.ClearCache()
    End Sub

#End Region

#Region "Handling ContextNeeded Event"

    Private Sub RaiseContextNeeded()
        ' The cache is cleared before asking the host, so a reloaded context does not see stale
        ' data.
        If Me.pContext Is Nothing OrElse Not Me.pContext.SelectionObject.MetaDataLoaded Then
            ClearAllCache()
            RaiseEvent ContextNeeded(Me)
        End If
    End Sub

#End Region

#Region "Handling SelectedIndex and Dropdown Events"

    Private Sub cbxValueHelp_SelectedIndexChanged(ByVal iSender As Object, ByVal iEvent As System.EventArgs) Handles cbxValueHelp.SelectedIndexChanged
        ' This function is attached to the "SelectedIndexChanged" event of the "Value Help" combo box.
        ' Therefore, any changes to the "Value Help" combo are handled by this function. This sub accomplishes the following three aspects: 
        ' 1.	Checks for changes to the SELDropDown Index.
        ' 2.	Accordingly, modifies the SELSelectedValues collection.
        ' 3.	Raises the SelectionChanged Event.

        'Addressing issue with value help combo and command buttons having same shortcut.
        If Not Me.pHandleSelectedIndexChangedEvent Then
            Me.pHandleSelectedIndexChangedEvent = True
            Exit Sub
        End If

        ' Flush the previous selected values if any exist. 
        ' This also takes care of the .Clear scenario. Currently, the ddbox does not support multiple selections from 
        ' value help combo. For further details, please refer to the design documentation.
        If Not Me.pValues Is Nothing Then
            ' When pValues aliases pContext.Selections, this clear also empties the context's
            ' collection. A new collection is created only when there was none.
            Me.pValues.Clear()
        Else
            Me.pValues = New SelSelectedValues("dummy")
        End If

        If Not Me.cbxValueHelp.SelectedItem Is Nothing Then

            Dim oEntryValue As Object

            ' An entry's Value is one of four kinds. It is a String for the blank entry,
            ' ISelFullSelectedValues for a multi-value preselection, ISelPersonalValue for a value
            ' set, or a single ISelFullSelectedValue. Each kind takes its own branch below.
            oEntryValue = CType(Me.cbxValueHelp.SelectedItem, SelComboBoxEntry).Value

            If Not TypeOf oEntryValue Is ISelPersonalValue Then

                ' Only the blank entry built in FillPreSelectionEntries carries a String value.
                ' Choosing it leaves pValues empty, which is how the user clears the selection
                ' from a DropDownList combo.
                If TypeOf oEntryValue Is String Then

                    ' Do nothing. The value help combo does not contain any Value(s)

                ElseIf TypeOf oEntryValue Is ISelFullSelectedValues Then
                    ' Currrently this is just a place holder for future enhancement. 
                    ' The value help combo does not allow multiple values.
                    For Each oSelectedValue As ISelFullSelectedValue In CType(oEntryValue, ISelFullSelectedValues)
                        Me.pValues.Add(oSelectedValue)
                    Next
                Else
                    ' Single value. Verify if this value has already been added to collection of values; 
                    ' if not then the value can be added.
                    Dim oSelvalue As ISelFullSelectedValue = CType(oEntryValue, ISelFullSelectedValue)
                    If Not Me.pValues.Contains(SELConvert.ToSelectedValueKey(oSelvalue)) Then
                        Me.pValues.Add(oSelvalue)
                    End If
                End If
            Else
                AddValueSetToSelection(CType(oEntryValue, ISelPersonalValue), CType(Me.cbxValueHelp.SelectedItem, SelComboBoxEntry))
            End If

            ' Validating the input string is not Required in case of a ddbox.
            ' To remove any existing "Error and warning" icon when the selections have been modified.
            Me.pValidationRequired = False
            Me.errProvider.SetError(Me, "")
        End If
        ' Raise the event to notify the client (i.e. BEx Variable Screen) that the selection have been changed. The client will then invoke the context error etc.
        RaiseEvent SelectionChanged(Me)
    End Sub

    ''' <summary>
    ''' pContext must be set here. The selected key is read before Items.Clear drops the selection
    ''' and is restored by key afterwards.
    ''' </summary>
    Private Sub cbxValueHelp_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxValueHelp.DropDownClosed
        'THis event is needed for following: This is used to change the 
        'to enable the user to change his/her preference 
        'when the input mode is set to BOTH for Designer/Analyser scenarios.

        If Me.pContext.AllowExternalInput And (Not cbxValueHelp.Items Is Nothing) Then
            Dim sSelectedKey As String
            sSelectedKey = Me.GetSelectedItemKey()
            Dim oItemList As New ArrayList
            oItemList.AddRange(cbxValueHelp.Items)
            cbxValueHelp.Items.Clear()
            Dim oEntry As SelComboBoxEntry
            For Each item As SelComboBoxEntry In oItemList
                'Each item in the cbox needs to be cloned so that a deep copy results
                'And then after setting the force key to true, add to the collection 
                'Otherwise, all the items reference to the same object, and thus the issue
                oEntry = CType(item.Clone(), SelComboBoxEntry)
                ' Clones keep ForceKeyDisplay from leaking into entries shared with other lists.
                oEntry.ForceKeyDisplay = True
                cbxValueHelp.Items.Add(oEntry)
            Next
            Me.SelectItemByKey(sSelectedKey)
        End If
    End Sub

    ' Build the error string to be presented to the user later on
    Private Function GetErrorString(ByVal iErrorValues As ISelFullSelectedValues) As String
        ' An empty string means no errors, and callers test for it. For values A1 and B2 the
        ' result is the tooltip text, " : ", a line break, then "A1", a line break, "B2", and a
        ' final line break.
        GetErrorString = ""
        If Not iErrorValues Is Nothing AndAlso iErrorValues.Count > 0 Then
            GetErrorString = SELTexts.ErrorMessageToolTip & " : " & vbCrLf
            For Each oSelectedValue As ISelFullSelectedValue In iErrorValues
                GetErrorString = GetErrorString & oSelectedValue.ValueLowExt & vbCrLf
            Next
        End If
    End Function

    ' Build the warning string to be presented to the user later on
    Private Function GetWarningString(ByVal iErrorValues As ISelFullSelectedValues) As String
        ' For values A1 and B2 the result ends with "A1;B2;", including a trailing semicolon. An
        ' empty string means there is nothing to warn about.
        GetWarningString = ""
        If Not iErrorValues Is Nothing AndAlso iErrorValues.Count > 0 Then
            GetWarningString = SELTexts.ValueNotInMasterData & cCOLON_SEPARATOR
            For Each oSelectedValue As ISelFullSelectedValue In iErrorValues
                GetWarningString = GetWarningString & oSelectedValue.ValueLowExt & ";"
            Next
        End If
    End Function


    ''' <summary>
    ''' Handles the event 'DropDown'
    ''' Description: It calls the OnDropDown method and shows an information message if that fails
    ''' </summary>
    ''' <remarks>
    ''' This handling is needed for the values popup
    ''' This display is needed for file based values popup
    ''' to ensure that the popup is repopulated each time the user drops it down
    ''' </remarks>

    Private Sub cbxValueHelp_DropDown(ByVal iSender As Object, ByVal iEvent As System.EventArgs) Handles cbxValueHelp.DropDown
        ' Any failure while filling the list shows one generic message, and the cursor is restored
        ' in every case.
        Try
            Me.Cursor = SelUIUtil.DisplayBusy
            ' To raise ContextNeeded Event in case the background process bordecast fails just before the user clicks the value help button.
            Me.RaiseContextNeeded()
            ' Based on the value source information handle the drop down event.
            Me.OnDropDown()
        Catch objException As Exception
            SELErrorHandler.ShowInformation("There were some problems while fetching Dropdown Values.")
        Finally
            Me.Cursor = SelUIUtil.DisplayDefault
        End Try
    End Sub

#End Region


#Region "Handling Event Lostfocus"

    Private Sub cbxValueHelp_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxValueHelp.LostFocus
        ' Though this control has a drop down list combo box yet this function is being handled in order to provide the ability to the user to input the values manually (Import order).
        ' Currently The check has been put to see if the contents of the combo have changed due to manual input, do not perform the selection process as of now. Future
        ' functionality will be added to the DDBox to perform Manual entry at that point in time.

        If Me.pValidationRequired Then
            ' The typed text is kept for ValidateValuesIfNeeded, which prefers it over the combo
            ' text.
            SelUIUtil.ValidateTextString = Me.cbxValueHelp.Text
        End If

        Me.ValidateValuesIfNeeded()

    End Sub

    ''' <summary>
    ''' Handles the event 'LostFocus'
    ''' Description: This function is attached to the "LostFocus" event of the value text box.
    ''' Task: It clears the current selections when the text box has been emptied.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub edtValueString_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtValueString.LostFocus


        ' Flush out any pre-existing selections in the variable to ascertain a clean start.
        ' In case of empty strings, this code remove any lingering selections when the text field is now empty.
        If edtValueString.Text Is Nothing OrElse Trim(edtValueString.Text) = String.Empty Then
            If Not Me.pValues Is Nothing Then
                Me.pValues.Clear()
            End If
        End If

    End Sub
#End Region

#Region "Manually Edit Value Help when Control+K/Control+T is pressed"

    Private Sub cbxValueHelp_KeyDown(ByVal iSender As System.Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles cbxValueHelp.KeyDown

        ' Ctrl+K and Ctrl+T are checked first, so the display format can be switched even when the
        ' control is not editable.
        If iEvents.Control AndAlso iEvents.KeyCode = Keys.K Then
            ' Ctrl + K
            iEvents.Handled = True
            Me.ChangeDisplayFormat(SELTPresentation.KeyOnly)
        ElseIf iEvents.Control AndAlso iEvents.KeyCode = Keys.T Then
            ' Ctrl + T
            iEvents.Handled = True
            Me.ChangeDisplayFormat(SELTPresentation.TextOnly)
        ElseIf iEvents.KeyCode = Keys.ControlKey Then
            ' The Ctrl key's own press keeps the focus here for the K or T that follows.
        ElseIf Not Me.IsEditable OrElse Not Me.IsEditSupported Then
            Me.ttDDControl.SetToolTip(Me.cbxValueHelp, SELTexts.ManualEditingNotAllowed)
            Me.ttDDControl.AutoPopDelay = cAUTO_POP_DELAY
            iEvents.Handled = True ' Prevent the Control+A event and delete event from taking place in this case.
            Me.pValidationRequired = False
            Me.cmdValueHelp.Focus()
        ElseIf Me.pDisplayMode <> SelUIDisplayMode.Key AndAlso Not Me.pContext.AllowExternalInput Then
            iEvents.Handled = True
            Me.ttDDControl.SetToolTip(Me.cbxValueHelp, SELTexts.ChangeToKeyMode)
            Me.ttDDControl.AutoPopDelay = cAUTO_POP_DELAY
        Else
            ' SelectionChanged is raised for every accepted key press, before the text is
            ' validated.
            iEvents.Handled = False
            RaiseEvent SelectionChanged(Me)
        End If
    End Sub

#End Region
#Region "Handling Methods for Events"

    ''' <summary>
    ''' Only one source fills the list, in this priority: history, then values, then variables.
    ''' SelectionObject must implement ISelAttribute.
    ''' </summary>
    Private Sub OnDropDown()
        If Not Me.pContext Is Nothing AndAlso Not Me.pContext.SelectionObject Is Nothing Then
            If Me.pContext.SelectionObject.AllowHistory Then
                Me.FillHistoryValues()
            ElseIf CType(Me.pContext.SelectionObject, ISelAttribute).AllowValues Then
                Me.FillAllValues()
            ElseIf Me.pContext.SelectionObject.AllowVariables Then
                Me.FillAllVariables()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Will invoke the Selector
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInvokeSelector()
        'Show Selector
        Me.pValues = Me.InvokeSelector()
        If Not Me.pValues Is Nothing AndAlso Me.pValues.Count > 0 Then
            ' The drop-down style must be set before SetTextForCombo, because
            ' FillPreSelectionEntries adds the blank entry only in DropDownList mode.
            Me.SetComboDropDownStyle()
            Me.SetTextForCombo(Me.pValues)
            'Set the ToolTip for this combo
            Dim sLongTooltip As String = Nothing
            Dim stemp As String = SelUIUtil.GetDisplayText( _
                sLongTooltip, _
                pValues, _
                SelUIDisplayMode.Text, _
                ";", _
                Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                SELTExecutionMode.Default, Nothing)

            If stemp.Length > 500 Then
                stemp = stemp.Substring(0, 500) & "..."
            End If

            Me.ttDDControl.SetToolTip(Me.cbxValueHelp, stemp)
            Me.pValidationRequired = False
            'To remove any existing "Error and warning" icon when the selections have been modified.
            Me.errProvider.SetError(Me, "")
        Else
            ' An empty or cancelled result with no prior values only resets the combo to its blank
            ' state.
            Me.FillPreSelectionEntries(Me.pValues)
        End If

    End Sub

#End Region

#Region "Initialize UI Texts,Properties and Help"

    Private Sub InitializeTexts()

        ' Specify the Tool tip string for the DDBox Control
        Me.ttDDControl.SetToolTip(Me.cbxValueHelp, Me.cbxValueHelp.Text)
        Me.ttDDControl.SetToolTip(Me.edtValueString, Me.edtValueString.Text)
        Me.ttDDControl.SetToolTip(Me.cmdValueHelp, SELTexts.InvokeSelectorToolTip)
        Me.ttDDControl.SetToolTip(Me.picValueHelp, SELTexts.InvokeSelectorToolTip)

    End Sub

    Private Sub InitializeImages()

        Me.picValueHelp.Image = BExSharedImageList.SmallImageList.Images(14)

    End Sub

    Private Sub InitializeProperties()
        ' At Load the context may still be Nothing, which gives a DropDownList. The initial text
        ' is not parsed on the first LostFocus.
        Me.SetComboDropDownStyle()
        Me.pValidationRequired = False
    End Sub

    Private Sub InitHelp()
        ' Initialize the help control and specify HTML file name which contains the help.
        Me.hlpSelDDControl.HelpNamespace = SELHelp.GetHelpForGeneralSelector
        Me.hlpSelDDControl.SetHelpNavigator(Me, HelpNavigator.Index)
    End Sub


#End Region


#Region "Internal Methods For DropDown"

    ''' <summary>
    ''' This method fills the drop down of combo box with HISTORY values
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillHistoryValues()

        Dim oHierarchy As ISelHierarchy
        Dim processResult As SELTProcessResult
        Dim oGetMetadata As ISelGetMetaData
        Dim oFilterConditions As ISelFilterConditions

        ' Hierarchy history is loaded and shown only when none is present. Otherwise the current
        ' combo items are kept.
        If Me.pContext.SelectionObject.IsHierarchyActive Then

            'HierHistory 
            If Me.pContext.ValueSource.SupportsHierHistory = SELTSupport.NotSupported Then
                Exit Sub
            End If

            oHierarchy = Me.pContext.SelectionObject.ActiveHierarchy

            If Me.pContext.ValueSource.HierHistory Is Nothing OrElse Me.pContext.ValueSource.HierHistory.Count < 1 Then
                processResult = Me.pContext.ValueSource.LoadHierarchies(CType(Me.pContext.SelectionObject, ISelAttribute).TechName, Me.pContext.SelectionObject.Hierarchies)

                If processResult = SELTProcessResult.DeactivateValueSource Then
                    SelUIUtil.DefaultValueSource.LoadHierarchies(CType(Me.pContext.SelectionObject, ISelAttribute).TechName, Me.pContext.SelectionObject.Hierarchies)
                End If

                SelUIUtil.GetBestMatchedHierarchy(oHierarchy, Me.pContext.SelectionObject.Hierarchies, Me.pContext.ValueSource)

                Me.pContext.ValueSource.LoadHierHistory( _
                                    Me.pContext.SelectionObject, _
                                    oHierarchy, _
                                    SelUIUtil.GetDDFilterConditions(Me.pContext))
                Me.FillDropDownEntries(Me.pContext.ValueSource.HierHistory, oHierarchy)
            End If

        Else
            ' History
            If Me.pContext.ValueSource.SupportsHistory = SELTSupport.NotSupported Then
                Exit Sub
            End If

            ' Supported uses the context's own source. Any other value except NotSupported falls
            ' back to SelUIUtil.DefaultValueSource. The same rule applies to values, variables and
            ' settings.
            If Me.pContext.ValueSource.SupportsHistory = SELTSupport.Supported Then
                oGetMetadata = Me.pContext.ValueSource
            Else
                oGetMetadata = SelUIUtil.DefaultValueSource
            End If

            oFilterConditions = SelUIUtil.GetFilterConditions(SelUIToolType.History, Me.pContext)
            oGetMetadata.LoadHistory(Me.pContext.SelectionObject, oFilterConditions, False)
            Me.FillDropDownEntries(oGetMetadata.History)
        End If

    End Sub

#End Region

#Region "Internal method to Pop the Value SetValues in case of both Designer and Analyzer scenarios and Dropdown style"


    ''' <summary>
    ''' Adds all the values if 
    ''' the selected value is a value set otherwise do nothing. 
    ''' </summary>
    ''' <param name="iValueSet">Selected value</param>
    ''' <remarks></remarks>
    Private Sub AddValueSetToSelection(ByVal iValueSet As ISelPersonalValue, ByRef iEntry As SelComboBoxEntry)

        ''If the object selected is a Value Set set we need to first explode this Value Set set into it's constituent elements 
        ''and then put all those individual elements into the pValues Collection
        Dim oValueSetValueChildren As ISelPersonalValues
        If Not iValueSet Is Nothing Then
            ' Only value sets are expanded, and any other personal value is ignored. Members come
            ' from the history filter conditions for this ValueSetId.
            If Not iValueSet.LowFlag = SELTPersValFlag.ValueSet Then Exit Sub

            'Note : "Logic to add the Value Set to selected values"
            'Once user picks the value and double clicks it gets selected
            'This means that its currently selected
            'Now user reopens the value help, the Value set appears as one of the entry in the dropdown
            'When he selects that value set all the values present within the value
            'set gets selected.
            'But if the combo box is editable, and if the user deletes all selected values and come back to
            'the dropdown he would be able to see the valueset as one of the entries, so if he selects it
            'all the values within the value set gets reselected -> INC0043086593
            'Therefore, we are just adding an extra check for the scenario mentioned.
            'To handle this scenario, the Preselection entry displayed in the ddbox
            'would be selected one if its found as one of its contents

            oValueSetValueChildren = Me.pContext.ValueSource.LoadFavouriteChildren(Me.pContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, Me.pContext), iValueSet.ValueSetId)

            If Not oValueSetValueChildren Is Nothing Then
                For Each oValueSetValue As ISelPersonalValue In oValueSetValueChildren
                    Me.pValues.Add(SELConvert.ToSelectedValue(oValueSetValue, Me.pContext.SelectionObject, Nothing, False, False))

                Next
                ' This rebuilds the items and selects the new preselection entry. The chosen
                ' entry's text is then set to the resulting combo text.
                Me.SetTextForCombo(Me.pValues)
                iEntry.Text = Me.cbxValueHelp.Text
            End If
        End If
    End Sub

#End Region

#Region "Internal Methods to Pop All the Values,Variables and Histroy"


    Private Sub FillAllValues()
        If Not CType(pContext.SelectionObject, ISelAttribute).AllowValues Then Exit Sub
        Dim oGetMetadata As ISelGetMetaData


        If Me.pContext.ValueSource.SupportsValues = SELTSupport.NotSupported Then
            Exit Sub
        End If

        If Me.pContext.ValueSource.SupportsValues = SELTSupport.Supported Then
            oGetMetadata = Me.pContext.ValueSource
        Else
            oGetMetadata = SelUIUtil.DefaultValueSource
        End If

        If Me.pContext.ValueSource.Values Is Nothing Then
            oGetMetadata.LoadValues(Me.pContext.SelectionObject, Me.pContext.SelectionObject.SelectionConditions, Me.pContext.SelectionObject.Attributes, False)
        End If

        Me.InitDisplayMode()
        Me.FillDropDownEntries(oGetMetadata.Values)

    End Sub

    Private Sub FillAllVariables()

        Dim variablesSupport As SELTSupport

        variablesSupport = Me.pContext.ValueSource.SupportsVariables
        If Me.pContext.SelectionObject.AllowVariables Then
            If variablesSupport = SELTSupport.NotSupported Then
                Exit Sub
            End If

            Dim data As ISelGetMetaData
            If variablesSupport = SELTSupport.Supported Then
                data = Me.pContext.ValueSource
            Else
                data = SelUIUtil.DefaultValueSource
            End If
            data.LoadVariables(Me.pContext.SelectionObject)
            Dim vars As ISelVariables
            Dim paramsel As SELTParameterSelection
            Dim bIsMultivalueSupported As Boolean

            paramsel = SELTParameterSelection.NotSelected

            With pContext.SelectionObject
                ' If any of value, range or hierarchy multiplicity is Multiple, only variables
                ' that fit BothRequired are offered.
                bIsMultivalueSupported = ((.ValueMultiplicity = SELTMultiplicity.Multiple) Or (.RangeMultiplicity = SELTMultiplicity.Multiple) _
                    Or (.HierMultiplicity = SELTMultiplicity.Multiple))
            End With

            If bIsMultivalueSupported Then
                paramsel = SELTParameterSelection.BothRequired
            Else
                paramsel = SELTParameterSelection.NotSelected
            End If

            vars = data.Variables
            ' The display mode must be current before entries are built, because entry text
            ' depends on it.
            Me.InitDisplayMode()
            Me.FillDropDownEntries(SelUIUtil.FilterVariables(pContext.SelectionObject.VariableType, paramsel, vars, pContext.SelectionObject.IsDate, pContext.SelectionObject.IsVersion))

        End If
    End Sub

#End Region

#Region "Internal Methods to Pop Drop down values"

#Region "Find key in combo and select it"

    'Build the PRESELECTION as per the rule defined
    Private Sub FillPreSelectionEntries(ByVal iValues As ISelFullSelectedValues, Optional ByVal iSelectThisValue As Boolean = False)
        Dim bFound As Boolean = False
        Dim bValueFoundInCollection As Boolean = False

        'For DDLB case, need a dummy entry to flush out the selected value
        Dim oEntry As SelComboBoxEntry

        Dim oEntryFound As SelComboBoxEntry = Nothing

        Dim oLowPreSelectionValue As ISelPersonalValue
        If cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList Then
            oEntry = New SelComboBoxEntry
            oEntry.Key = cNOVALUE
            oEntry.Text = String.Empty
            oEntry.Value = String.Empty
            If Me.cbxValueHelp.Items.Count > 0 Then
                Me.cbxValueHelp.Items.Insert(0, oEntry)
            Else
                Me.cbxValueHelp.Items.Add(oEntry)
            End If
        End If

        'Now ADD the PRESELECT based on RULE
        'RULE: If  NO preselection data exists then DO NOT add any extra PRESELECT entry whatsoever
        'That is, if preselection in one value then add the value as PRESELECT in the DD combo
        'If more than one value in preselection then add only a SINGLE PRESELECT item in the combo 
        'with value sign as internal collection of values

        If iValues Is Nothing OrElse iValues.Count < 1 Then
            If Me.cbxValueHelp.Text <> String.Empty Then
                Me.cbxValueHelp.Text = String.Empty
            End If
            Exit Sub
        End If

        ' When the first value's LowFlag is INCLUDINGHIGH, only that first value becomes the
        ' entry, keyed by its selected-value key. Any further values in iValues are not shown.
        If iValues.Item(0).LowFlag = SELTLowHighFlag.INCLUDINGHIGH Then
            oEntry = New SelComboBoxEntry
            oEntry.Key = SELConvert.ToSelectedValueKey(iValues.Item(0))
            oEntry.Value = iValues.Item(0)
            oEntry.Text = SelUIUtil.GetSingleValueDisplayText(iValues.Item(0), pDisplayMode, False, False, SELTExecutionMode.Default, Nothing)
            bValueFoundInCollection = True
        Else
            oLowPreSelectionValue = SELConvert.ToPersonalValue(iValues.Item(0), Me.pContext.SelectionObject.IsCompoundCharacteristic)
            oEntry = New SelComboBoxEntry

            ' With more than one value the key is cPRESEL and bValueFoundInCollection stays False.
            ' Such an entry is never matched against existing items and is always inserted.
            If iValues.Count > 1 Then
                oEntry.Key = cPRESEL
            ElseIf Not oLowPreSelectionValue Is Nothing Then
                oEntry.Key = oLowPreSelectionValue.Key
                bValueFoundInCollection = True
            Else
                oEntry.Key = String.Empty
                bValueFoundInCollection = True
            End If

            ' The entry keeps the whole collection, and SelectedIndexChanged copies each member
            ' back into pValues when it is chosen.
            oEntry.Value = iValues
            Dim sLongToolTip As String = Nothing
            Dim stemp As String = SelUIUtil.GetDisplayText( _
                sLongToolTip, _
                iValues, _
                Me.pDisplayMode, _
                ";", _
                Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, Me.pContext.ExecutionMode, Nothing)

            ' Display text is capped at 500 characters plus "..."; for example, a 620-character
            ' text becomes 503 characters. The key text in DisplayKey gets the same cap below.
            If stemp.Length > 500 Then
                stemp = stemp.Substring(0, 500) & "..."
            End If

            oEntry.Text = stemp

            If sLongToolTip.Length > 500 Then
                sLongToolTip = sLongToolTip.Substring(0, 500) & "..."
            End If

            oEntry.DisplayKey = sLongToolTip

            If Me.pContext.AllowExternalInput Then
                oEntry.ForceKeyDisplay = True
            End If

        End If

        ' Requirement: If the preselection value is not in dropdown list then it needs to be put in the last position
        '               If it is in the dropdownlist then no action is needed

        ' Skip if the preselection value is already found in the list of values, update flag if the manually added key value readily matches the preselection value

        If bValueFoundInCollection Then
            ' Keys are compared after trimming, and the first match wins. The GoTo only leaves the
            ' loop.
            For Each oItem As SelComboBoxEntry In Me.cbxValueHelp.Items
                If oItem.Key.Trim = oEntry.Key.Trim Then
                    oEntryFound = oItem
                    bFound = True
                    GoTo DDPreSelectionDone
                End If
            Next
        End If

DDPreSelectionDone:
        ' PreSelection is not already a drop down value so need to add it at end of the dropdown list
        If Not bFound Then
            If cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown Then
                If Me.cbxValueHelp.Items.Count > 0 Then
                    Me.cbxValueHelp.Items.Insert(0, oEntry)
                Else
                    Me.cbxValueHelp.Items.Add(oEntry)
                End If
            ElseIf cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList Then
                If Me.cbxValueHelp.Items.Count > 1 Then
                    Me.cbxValueHelp.Items.Insert(1, oEntry)
                Else
                    Me.cbxValueHelp.Items.Add(oEntry)
                End If
            End If
        End If

        'Explicitly select PRESELECT entry on dropdown if specified 
        'Used for "Clear" button action
        If iSelectThisValue Then
            Me.cbxValueHelp.Items.Remove(oEntryFound)
            If Not Me.cbxValueHelp.Items.Contains(oEntry) Then
                Me.cbxValueHelp.Items.Add(oEntry)
            End If
            ' Mono, unlike .NET, keeps the selected index when an entry is inserted before it, so the
            ' new entry may already hold it under the old text; it is then unselected first.
            If Me.cbxValueHelp.SelectedItem Is oEntry Then Me.cbxValueHelp.SelectedIndex = -1
            Me.cbxValueHelp.SelectedItem = oEntry
        End If

    End Sub


    Private Sub FillDropDownEntries(ByVal iValues As ISelSelectionValues, Optional ByVal iHierarchy As ISelHierarchy = Nothing)
        Dim i As Integer = 0

        Dim oEntry As SelComboBoxEntry
        Dim nmax As Integer = cMAX_HISTORY_COUNT
        Dim stemp As String
        Dim oSelectedValue As ISelSelectionValue
        Me.cbxValueHelp.Items.Clear()


        ' At most cMAX_HISTORY_COUNT values are listed; with fewer, all are listed. Unlike the
        ' other overloads, the previous selection is not restored here.
        If iValues.Count < nmax Then
            nmax = iValues.Count
        End If

        For i = 0 To nmax - 1
            oSelectedValue = iValues(i)
            oEntry = New SelComboBoxEntry
            oEntry.Key = oSelectedValue.InternalValue
            ' An empty display text falls back to the technical name in single quotes.
            If oSelectedValue.DisplayText Is Nothing OrElse Len(oSelectedValue.DisplayText) < 1 Then
                stemp = "'" & oSelectedValue.TechName & "'"
            Else
                stemp = oSelectedValue.DisplayText
            End If
            oEntry.Text = SelUIGlobal.DisplayText(oSelectedValue.InternalValue, stemp, Me.pDisplayMode, False)
            oEntry.Value = SELConvert.ToSelectedValue(oSelectedValue, Me.pContext.SelectionObject.TechName, SELTOperatorType.EQ, SELTSignType.I)
            Me.cbxValueHelp.Items.Add(oEntry)
        Next

        'Before returning, add the preselection
        Me.FillPreSelectionEntries(Me.pPreSelections)

    End Sub

    Private Sub FillDropDownEntries(ByVal iVariables As ISelVariables)
        Dim i As Integer = 0

        Dim oEntry As SelComboBoxEntry
        Dim nmax As Integer = cMAX_HISTORY_COUNT
        Dim oValue As ISelFullSelectedValue
        Dim sSelectedKey As String


        'Get existing selected variable key
        sSelectedKey = Me.GetSelectedItemKey()

        Dim oVariable As ISelVariable

        Me.cbxValueHelp.Items.Clear()
        If iVariables.Count < nmax Then
            nmax = iVariables.Count
        End If

        For i = 0 To nmax - 1
            oVariable = iVariables.Item(i)
            oEntry = New SelComboBoxEntry
            oValue = SELConvert.ToSelectedValue(oVariable, Nothing, Me.pContext.SelectionObject, SELTOperatorType.EQ, SELTSignType.I)
            oEntry.Key = SELConvert.ToSelectedValueKey(oValue)
            oEntry.Value = oValue
            oEntry.Text = SelUIUtil.GetSingleValueDisplayText(oValue, Me.pDisplayMode, False, False, SELTExecutionMode.Default, Nothing)
            Me.cbxValueHelp.Items.Add(oEntry)
        Next

        'Before returning, add the preselection
        Me.FillPreSelectionEntries(Me.pPreSelections)
        ' Select item by key; this is to display the selected variable
        If sSelectedKey <> String.Empty Then
            Me.SelectItemByKey(sSelectedKey)
        End If
    End Sub

#End Region

#End Region

#Region "Internal Methods To Fetch the Values from Context into UI"


    ''' <summary>
    ''' A Nothing context can occur when the parent failed to build one. Existing values are then
    ''' cleared, and the visible controls are left as they are.
    ''' </summary>
    Private Sub OnContextChanged()


        If Me.pContext Is Nothing Then
            'In this case there can be many due to excecptions
            'thrown in the parent.
            If Not Me.pValues Is Nothing Then
                Me.pValues.Clear()
            End If
        Else
            If Me.pContext.SelectionObject.MetaDataLoaded = False Then
                Dim processResult As SELTProcessResult
                Dim keepValueHelpOff As Boolean = False
                ' On the variable screen a False AllowValueHelp is set back to False after
                ' LoadInfoObject. Loading the info object therefore cannot switch value help on.
                If Me.pContext.SelectionObject.IsInVariableScreen And Not Me.pContext.SelectionObject.AllowValueHelp Then
                    ' This implies that the control did not have data to show value help.
                    ' The value help flag is restored after the info object has been loaded.
                    keepValueHelpOff = True
                End If
                processResult = pContext.ValueSource.LoadInfoObject(CType(Me.pContext.SelectionObject, ISelAttribute).TechName, Me.pContext.SelectionObject)
                If keepValueHelpOff Then
                    CType(Me.pContext.SelectionObject, ISelAttribute).AllowValueHelp = False
                End If
                ' DeactivateValueSource means the context's source could not serve the request, so
                ' the default source loads it instead. FillHistoryValues uses the same fallback
                ' for hierarchies.
                If processResult = SELTProcessResult.DeactivateValueSource Then
                    SelUIUtil.DefaultValueSource.LoadInfoObject(CType(Me.pContext.SelectionObject, ISelAttribute).TechName, Me.pContext.SelectionObject)
                End If

                If pContext.ValueSource.SupportsSettings = SELTSupport.Supported Then
                    pContext.ValueSource.LoadSettings(pContext.SelectionObject)
                ElseIf pContext.ValueSource.SupportsSettings = SELTSupport.Default Then
                    SelUIUtil.DefaultValueSource.LoadSettings(pContext.SelectionObject)
                End If

            End If

            If CType(Me.pContext.SelectionObject, ISelAttribute).AllowValueHelp Then
                Me.edtValueString.Visible = False
                Me.cbxValueHelp.Visible = True
                Me.cmdValueHelp.Visible = True
                Me.picValueHelp.Visible = True
                ' The picture sits over the button at almost the same position and size, so it has
                ' to be drawn on top.
                Me.picValueHelp.BringToFront()
            Else
                Me.edtValueString.Visible = True
                Me.cbxValueHelp.Visible = False
                Me.cmdValueHelp.Visible = False
                Me.picValueHelp.Visible = False
            End If

            ' this call must be before calling FIllPreSelectionEntries to set proper Display mode preference
            Me.InitDisplayMode()

            'First Copy the SELECTION into PRESELECTION
            'IMPORTANT
            If Not Me.pContext.Selections Is Nothing AndAlso Me.pContext.Selections.Count > 1 Then
                Me.CopySelections(Me.pContext.Selections, Me.pPreSelections)
            End If

            'Create a local selection object
            Me.pValues = Me.pContext.Selections

            Me.SetComboDropDownStyle()
            ' if the invokeselector doesnt return any values then selections should be taken as the preselection 
            Me.RefreshSelections()

        End If
    End Sub

    ''' <summary>
    ''' Precedence runs from the context's DisplayFormat, to the user-set presentation, to the
    ''' object's PresentationType. For example, a user-set TextOnly shows text unless the context's
    ''' DisplayFormat is KeyOnly.
    ''' </summary>
    Private Sub InitDisplayMode()
        If Me.pContext.SelectionObject.UserSetPresentationType = SELTPresentation.None Then
            Me.pDisplayMode = SelUIUtil.ToUIDisplayMode(Me.pContext.SelectionObject.PresentationType)
        Else
            Me.pDisplayMode = SelUIUtil.ToUIDisplayMode(Me.pContext.SelectionObject.UserSetPresentationType)
        End If

        If Me.pContext.DisplayFormat <> SELTPresentation.None Then
            Me.pDisplayMode = SelUIUtil.ToUIDisplayMode(Me.pContext.DisplayFormat)
        End If

    End Sub

    ' To set the Current Selection as per the preselections irrespective of the fact whether they are valid or
    ' not. The only action which this method takes is to check if the selection collection is not empty and then
    ' perform a SetPreSelection.
    ' NOTE: Only the copy does not imply .Assign as of now. In the .Assign method it is necessary to cleanup the
    '       SELSelectedValues if neccessary and available or delete those SELSelectedValues and create a new SELSelectedValues.

    Private Sub CopySelections(ByVal iFromSel As ISelFullSelectedValues, ByRef iToSel As ISelFullSelectedValues)


        If Not iFromSel Is Nothing AndAlso iFromSel.Count > 0 Then
            If iToSel Is Nothing Then
                iToSel = New SelSelectedValues("dummy")
            Else
                iToSel.Clear()
            End If

            For Each oSelectedValue As ISelFullSelectedValue In iFromSel
                iToSel.Add(oSelectedValue)
            Next
        Else
            iToSel = Nothing
        End If

    End Sub

#End Region


#Region "Editing the Selections at runtime"

    ''' <summary>
    ''' Empty selections get a fresh empty collection, so pValues is never Nothing afterwards. In
    ''' that case the context's Selections are not overwritten.
    ''' </summary>
    Private Sub RefreshSelections()

        If Not Me.pValues Is Nothing AndAlso Me.pValues.Count > 0 Then

            ' Set the Context here.
            Me.pContext.Selections = Me.pValues

            If CType(Me.pContext.SelectionObject, ISelAttribute).AllowValueHelp Then
                ' Generate Text String from the Selections received from the Selector.
                ' Here two items are getting set: the Combo Box's Text (in the function "Set_TextForCombo") and the Collection of SELSelected Values.
                Me.SetTextForCombo(Me.pContext.Selections)
            Else
                ' With external input allowed the text box always shows keys, whatever the display
                ' mode.
                If Me.pContext.AllowExternalInput Then
                    Me.edtValueString.Text = SelUIUtil.GetDisplayText( _
                         Nothing, _
                         Me.pContext.Selections, _
                         SelUIDisplayMode.Key, _
                         ";", _
                         Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                         SELTExecutionMode.Default, Nothing)
                Else
                    Me.edtValueString.Text = SelUIUtil.GetDisplayText( _
                         Nothing, _
                         Me.pContext.Selections, _
                         Me.pDisplayMode, _
                         ";", _
                         Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                         SELTExecutionMode.Default, Nothing)
                End If

            End If
        Else
            Me.pValues = New SelSelectedValues("dummy")
            Me.SetTextForCombo(Me.pValues)
            Me.edtValueString.Text = String.Empty
        End If

        ' The displayed text is now generated from the values, so it needs no parsing on the next
        ' LostFocus.
        pValidationRequired = False

    End Sub

#End Region

#Region "Validation of entries in the ddbox"

    Private Sub ValidateValuesIfNeeded()

        ' The 2 lines below ensure that the Warning function in the BEx Variable Screen be called when the User clears the combo box into which he has previously entered a value.
        If Me.cbxValueHelp.Text.Contains("{") And Me.Parent.Name = "BExVarScreen" Then
            Me.pValidationRequired = True
        End If

        If Not Me.pValidationRequired Then Exit Sub

        ' This sub accomplishes the following three aspects: 
        ' 1.	Checks for changes to the Combo Text String and if changes are detected in the combo's Text String then, parses strings as per the rules.
        ' The string is parsed and converted to values and put into the Collection of SELSelected Values.
        ' 2.	If the string entry conforms to the ABAP selection rules then, the collection of values is modified according to those rules.
        ' 3.	Raises the SelectionChanged Event based on the appropriate situation outlined in the design documentation.
        Dim sTooltip As String
        Dim oErrorValues As ISelFullSelectedValues
        Dim swarningstring As String
        Dim oSelectedValue As ISelFullSelectedValue

        ' Empty text clears the selection and any error icon, but raises no SelectionChanged.
        If Me.cbxValueHelp.Text Is Nothing OrElse Trim(Me.cbxValueHelp.Text) = String.Empty Then
            If Not Me.pValues Is Nothing Then
                Me.pValues.Clear()
            End If

            ' The next line removes any Error or Warning icon in this case because the text string is empty.
            errProvider.SetError(Me, "")

        Else

            ' When .Clear implemented remove below 3 lines.....
            If Not Me.pValidateUserEntries Then
                Me.FillComboTextSelections()
                Exit Sub
            End If

            If Not Me.pValues Is Nothing Then
                Me.pValues.Clear()
            End If

            ' The validate function parses and generates a new string presentation based on the values and a form request is fired to the server based on
            ' the hierarchy or data node for the new sub selections only.
            ' The Parse and Validate function is being called depending upon whether its a call by KeyPress on the Value Help Text box or in case of an
            ' event raised by the Value Help function. In the later case the value of the variable "Validate Text String" would = "" as it is not set.

            ' Common Function to copy existing selections to the pValues here after call to CopySelections will be moved to Refresh selections when we
            ' copy the old values to the newvalues automatically.

            If SelUIUtil.ValidateTextString = "" Or SelUIUtil.ValidateTextString = String.Empty Then
                pContext.ValueSource.ValidateInputString(Me.cbxValueHelp.Text, pContext.SelectionObject, Me.pContext.SelectionObject.ActiveHierarchy, Me.pValues, oErrorValues, sTooltip)
            Else
                pContext.ValueSource.ValidateInputString(SelUIUtil.ValidateTextString, pContext.SelectionObject, Me.pContext.SelectionObject.ActiveHierarchy, Me.pValues, oErrorValues, sTooltip)
            End If

            ' When user data may be checked and allowed, invalid values are handled by execution
            ' mode. In Planning they are warned about and kept. In Analyzer or Default they are
            ' kept only when non-existing master data is allowed (by the dialog-wide flag or this
            ' control's flag) and the data type is NUMC or CHAR; otherwise an error is shown and
            ' they are dropped. In other modes they are dropped without a message.
            If pCheckAndAllowUserData = True Then
                swarningstring = GetWarningString(oErrorValues)
                pValidationRequired = False
                If swarningstring <> "" Then

                    If pContext.ExecutionMode = SELTExecutionMode.Planning Then
                        SELErrorHandler.ShowWarning(swarningstring, "", "")
                        For Each oSelectedValue In oErrorValues
                            pValues.Add(oSelectedValue)
                        Next
                    ElseIf pContext.ExecutionMode = SELTExecutionMode.Analyzer Or _
                           pContext.ExecutionMode = SELTExecutionMode.Default Then

                        If ((BExSelectorDialog.SelUIDialog.IsNonExisitngMasterDataValuesSupported OrElse
                             IsNonExisitngMasterDataValuesSupported) AndAlso
                            (pContext.SelectionObject.DataType = "NUMC" Or
                            pContext.SelectionObject.DataType = "CHAR")) Then
                            SELErrorHandler.ShowWarning(swarningstring, "", "")


                            For Each oSelectedValue In oErrorValues

                                pValues.Add(oSelectedValue)

                            Next

                        Else

                            SELErrorHandler.ShowError(swarningstring, "", "")
                        End If

                    End If

                    ' This path shows a message box instead of setting the error icon, so
                    ' ShowSelector still returns True afterwards.
                    RefreshSelections()
                    Exit Sub
                End If
            End If

            ' Set tooltip in either case
            sTooltip = GetErrorString(oErrorValues)
            ' On error the combo text is left unchanged and fully selected for correction. pValues
            ' keeps whatever validation returned. While the error text is set, ShowSelector
            ' returns False.
            If sTooltip <> "" Then
                ' Display the error text in the required format to the user.

                ' This code highlights the invalid selection for user
                ' Select() is used to highlight the text that is selected
                Me.cbxValueHelp.Select(0, Me.cbxValueHelp.Text.Length)
                errProvider.SetIconAlignment(Me, ErrorIconAlignment.MiddleRight)
                ' A padding of -30 moves the icon 30 pixels to the left of the default MiddleRight
                ' position.
                errProvider.SetIconPadding(Me, -30)
                errProvider.SetError(Me, sTooltip)
                Me.pValidationRequired = False
            Else
                ' Set Validation Required = False becasue the selections have now been modified into a form which is in accordance with the selection rules.
                Me.pValidationRequired = False
                ' Removes stray "error and warning" icons if selections have been modified.
                errProvider.SetError(Me, "")
                ' Call this function to modify the Textstring in the Value help combo based on the values in the collection of SELSelected Values
                Me.RefreshSelections()
            End If
        End If

    End Sub

#End Region

#Region "Property Accessors and Methods"

    ''' <summary>
    ''' The dialog works on a copy of pValues, so a cancelled dialog leaves pValues as it was. Typed
    ''' text is validated again only when it was edited, the control is editable and edit-supported,
    ''' and hierarchy editing is off.
    ''' </summary>
    Private Function InvokeSelector() As ISelFullSelectedValues

        'Produces an UI Selector instance of type SelUIDialog.
        Dim oSelectionDialog As SelUIDialog

        'Variable for the output error values
        Dim oErrorValues As ISelFullSelectedValues

        Dim oInputValuesToBeChecked As ISelFullSelectedValues

        'Variable for the output error text
        Dim sOutputErrTxt As String


        'Produces an UI Selector instance of type SelSelectorUI.
        oSelectionDialog = New SelUIDialog

        'Before invoking the selector, check if the cbBox contains at least one value.
        'Otherwise, don't open the UI Selector, but display the default selection
        'In case a UI Selector was invoked before, the current selection made in that UI Selector is
        'available in the SELSelector pValues variable. Therefore, in case no context is set as a current
        'selection, add all available selections in the UI Selector to the combo box.

        If Not Me.pValues Is Nothing AndAlso Me.pValues.Count > 0 Then

            'Do not change values of pValues
            Me.CopySelections(Me.pValues, oInputValuesToBeChecked)

            ' Check existing current selections are valid in case of error possibility. In case we have looped back.
            ' Check only in case a user has only entered a value in the text field and pressed the value help to get the pop-up.
            ' We should check valid entries only in Opt mode, and not for hierarchy values
            ' Do not change values of pValues
            If pValidationRequired AndAlso oInputValuesToBeChecked IsNot Nothing _
               AndAlso IsEditSupported() AndAlso IsEditable AndAlso Not IsHierEditable Then

                ' Specifies if any value entered by user via input box or ddbox is to be checked or not
                If SelUIUtil.ValidateTextString = "" Or SelUIUtil.ValidateTextString = String.Empty Then
                    pContext.ValueSource.ValidateInputString(Me.cbxValueHelp.Text,
                                                             pContext.SelectionObject,
                                                             Me.pContext.SelectionObject.ActiveHierarchy,
                                                             oInputValuesToBeChecked, oErrorValues, sOutputErrTxt)

                Else
                    pContext.ValueSource.ValidateInputString(SelUIUtil.ValidateTextString, pContext.SelectionObject,
                                                             Me.pContext.SelectionObject.ActiveHierarchy,
                                                             oInputValuesToBeChecked, oErrorValues, sOutputErrTxt)
                End If
            End If

            If Not oErrorValues Is Nothing Then
                ' Here we pick up what should be selections finally in the UI Selector
                ' Pics only single value entries and contains pattern entries which contain ignoring case
                For Each oValue As ISelFullSelectedValue In oErrorValues
                    ' Invalid values are fed back to the dialog by operator. EQ and NE are kept
                    ' only when user data may be allowed, and CP and NP only when contains-pattern
                    ' is allowed. Every other operator, such as a range, is always kept. The
                    ' string comparison is case-sensitive.
                    If oValue.ValueOperator.Equals("EQ") Or oValue.ValueOperator.Equals("NE") Then
                        ' In case of single value operator if the lowercase values is to be allowed we pick the invalid values
                        If pCheckAndAllowUserData = True Then
                            oInputValuesToBeChecked.Add(oValue)
                        End If
                    ElseIf oValue.ValueOperator.Equals("CP") Or oValue.ValueOperator.Equals("NP") Then
                        ' Add all the invalid CP and NP values if Contains Pattern switch is supported
                        If pContext.AllowContainsPattern Then
                            oInputValuesToBeChecked.Add(oValue)
                        End If
                    Else
                        ' Finally pick all the Values expressed as Ranges 
                        oInputValuesToBeChecked.Add(oValue)
                    End If
                Next
            End If

            oSelectionDialog.Selections = oInputValuesToBeChecked
        End If

        'Present the List of available and selected sel. values to the user.
        Me.pContext.SelectionObject.StartMode = SELTStartMode.Default

        oSelectionDialog.SelectorContext = Me.pContext

        ' This dialog-wide flag is overwritten with this control's setting each time the dialog
        ' opens. ValidateValuesIfNeeded later reads it as well.
        BExSelectorDialog.SelUIDialog.IsNonExisitngMasterDataValuesSupported =
                 Me.IsNonExisitngMasterDataValuesSupported

        ' A confirmed dialog clears the dirty bit for hierarchy-editable controls, because the
        ' text now comes from the dialog.
        If oSelectionDialog.ShowSelector Then

            If Me.IsHierEditable Then
                Me.SetDirty = False
            End If
            InvokeSelector = oSelectionDialog.Selections
        Else
            ' On cancel the current pValues is returned, so OnInvokeSelector redraws the existing
            ' selection.
            InvokeSelector = Me.pValues
        End If


    End Function

    ''' <summary>
    ''' The whole text becomes one EQ/I single value in every low field, without splitting on ";".
    ''' Empty text gives an empty collection.
    ''' </summary>
    Private Sub FillTextSelections()
        Dim oVal As ISelFullSelectedValue

        If Not Me.pValues Is Nothing Then
            Me.pValues.Clear()
        Else
            Me.pValues = New SelSelectedValues("dummy")
        End If
        If Not Me.edtValueString.Text Is Nothing AndAlso Me.edtValueString.Text <> String.Empty Then
            oVal = New SelSelectedValue
            oVal.InfoObjectName = CType(pContext.SelectionObject, ISelAttribute).TechName
            oVal.LowFlag = SELTLowHighFlag.SingleValue
            With oVal
                Dim svalue As String
                svalue = Me.edtValueString.Text
                If pContext.SelectionObject.AllowLowerCase Then
                End If
                .ValueLowExt = svalue
                .ValueLowExtNC = svalue
                .ValueLowInt = svalue
                .ValueLowIntNC = svalue
                .ValueLowText = svalue
                .ValueOperator = SELConvert.ToAbap(SELTOperatorType.EQ)
                .ValueSign = SELConvert.ToAbap(SELTSignType.I)
            End With
            Me.pValues.Add(oVal)
        End If
    End Sub

    Private Sub FillComboTextSelections()

        Dim sComboBoxString As String = String.Empty
        Dim bIsRangeChar As Boolean = False
        Dim bIsValueChar As Boolean = False

        If Not Me.pValues Is Nothing Then
            Me.pValues.Clear()
        End If

        If Not Me.cbxValueHelp.Text Is Nothing AndAlso Me.cbxValueHelp.Text <> String.Empty Then

            ' Range-only and value-only parsing flags follow the multiplicities. For example, no
            ' range multiplicity sets the range flag.
            If Me.SelectorContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.None Then
                bIsRangeChar = True
            End If

            If Me.SelectorContext.SelectionObject.ValueMultiplicity <> SELTMultiplicity.Multiple Then
                bIsValueChar = True
            End If

            ' Obtain values
            Me.pValues = SELConvert.ToSelectedValues(Me.cbxValueHelp.Text, Me.pContext.SelectionObject, ";", bIsRangeChar, bIsValueChar)

            ' Generate selection string depending on key/text or default
            If Me.pContext.AllowExternalInput Then
                sComboBoxString = SelUIUtil.GetDisplayText( _
                    Nothing, _
                    Me.pValues, _
                    SelUIDisplayMode.Key, _
                    ";", _
                    Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                    SELTExecutionMode.Default, Nothing)
            Else
                sComboBoxString = SelUIUtil.GetDisplayText( _
                Nothing, _
                Me.pValues, _
                Me.pDisplayMode, _
                ";", _
                Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                SELTExecutionMode.Default, Nothing)
            End If

            ' The text is rewritten only when it differs, and the flag skips the
            ' SelectedIndexChanged this causes.
            If Not Me.cbxValueHelp.Text = sComboBoxString Then
                Me.pHandleSelectedIndexChangedEvent = False
                'Set the Combo box String to this sum.
                Me.cbxValueHelp.Text = sComboBoxString
            End If

        End If

        'Set the ToolTip for this combo
        Me.ttDDControl.SetToolTip( _
            Me.cbxValueHelp, _
            SelUIUtil.GetDisplayText(Nothing, _
                pValues, _
                SelUIDisplayMode.Text, _
                ";", _
                Me.pContext.SelectionObject.IsCompoundCharacteristic, Me.pContext.SelectionObject.UseConcatenatedValue, _
                SELTExecutionMode.Default, Nothing))

    End Sub


    ''' <summary>
    ''' An editable control with external input is always DropDown. With no context, or when the
    ''' control is not editable, the display is not Key, or edit is not supported, it is
    ''' DropDownList. Otherwise it is DropDown.
    ''' </summary>
    Private Sub SetComboDropDownStyle()
        If Not Me.pContext Is Nothing AndAlso Me.IsEditable AndAlso Me.pContext.AllowExternalInput Then
            Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf Me.pContext Is Nothing Then
            Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList
        ElseIf Not Me.IsEditable OrElse Me.pDisplayMode <> SelUIDisplayMode.Key Then
            Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList
        ElseIf Not IsEditSupported() Then
            Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            Me.cbxValueHelp.DropDownStyle = ComboBoxStyle.DropDown
        End If
    End Sub

    ''' <summary>
    ''' Without a context, or when HierMultiplicity is above zero, editing is supported only for
    ''' hierarchy-editable controls.
    ''' </summary>
    Private Function IsEditSupported() As Boolean
        'If hierarchy is active, then edit control should be flagged as editable
        'else if multiplicity of hierarchy is not None then return false
        If Me.pContext Is Nothing OrElse Me.pContext.SelectionObject.HierMultiplicity > 0 Then
            If Me.IsHierEditable Then
                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function

    Public Property IsHierEditable() As Boolean
        Get
            Return pIsHierEditable
        End Get
        Set(ByVal Value As Boolean)

            pIsHierEditable = Value

        End Set
    End Property

    Public Property IsVarNodeToResolve() As Boolean
        Get
            Return pVarNodeToResolve
        End Get
        Set(ByVal Value As Boolean)

            pVarNodeToResolve = Value

        End Set
    End Property

    ''' <summary>
    ''' The late-bound access through Tag needs Option Strict Off. Any failure, such as a Nothing
    ''' Tag, is ignored.
    ''' </summary>
    Private WriteOnly Property SetDirty() As Boolean
        Set(ByVal Value As Boolean)
            Try
                ' cast not preferred, but this control cannot be used in other controls yet
                Me.Tag.nVariable.IsDirty = Value
            Catch ex As Exception
                ' just ignore the issue to prevent recursive error messages
                ' this may happen when object is not an ISelectionScreenVar attribute
                ' so nothing can be done at all.
            End Try
        End Set
    End Property

    Public Property ContainsErrors() As Boolean
        Get
            Return pContainsErrors
        End Get
        Set(ByVal Value As Boolean)
            pContainsErrors = Value
        End Set
    End Property

    Public Property SelectorContext() As ISelContext Implements ISelSelector.SelectorContext
        Get
            Return pContext
        End Get
        Set(ByVal Value As ISelContext)
            ' Assigning the same context instance again does not reload anything; only a different
            ' instance triggers OnContextChanged.
            If pContext Is Value Then
                Exit Property
            End If
            pContext = Value

            ' this helps to overwrite global(M)/local(W) attributes after retrieving context 
            Me.OnContextChanged()
        End Set
    End Property

    Friend Property ValidateUserEntries() As Boolean
        Get
            Return pValidateUserEntries
        End Get
        Set(ByVal Value As Boolean)
            pValidateUserEntries = Value
        End Set
    End Property

    Public Event ContextNeeded(ByVal iSender As Object) Implements ISelSelector.ContextNeeded

    Public Event SelectionChanged(ByVal iSender As Object) Implements ISelSelector.SelectionChanged

#End Region

#Region "ChangeDisplayFormat"

    Public Sub ChangeDisplayFormat(ByVal iFormat As SELTPresentation)

        ' Writing DisplayFormat into the context makes it override later InitDisplayMode calls.
        ' The style is set before RefreshSelections because the preselection layout depends on it.
        ' pContext must not be Nothing here.
        Me.pContext.DisplayFormat = iFormat
        Me.pDisplayMode = SelUIUtil.ToUIDisplayMode(iFormat)
        Me.SetComboDropDownStyle()

        Me.RefreshSelections()

    End Sub

#End Region

    Friend Property CheckAndAllowUserData() As Boolean
        Get
            Return pCheckAndAllowUserData
        End Get
        Set(ByVal Value As Boolean)
            pCheckAndAllowUserData = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows applies only through a SelUICtrlDDBox-typed reference. When the name is set through
    ''' a Control reference, it does not reach the child controls.
    ''' </summary>
    Public Shadows Property AccessibleName() As String
        Get
            Return MyBase.AccessibleName
        End Get
        Set(ByVal Value As String)
            MyBase.AccessibleName = Value
            ' Adding this code to AccessibleName to set the access names to all individual controls
            ' When the name is set for this control
            ' In this control when only the control name is set that is not propagating to child controls
            ' That is the reeason that this code is added.
            If Not Me.cbxValueHelp Is Nothing Then
                Me.cbxValueHelp.AccessibleName = Value
            End If
            If Not Me.cmdValueHelp Is Nothing Then
                Me.cmdValueHelp.AccessibleName = Value
            End If
            If Not Me.edtValueString Is Nothing Then
                Me.edtValueString.AccessibleName = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' This property is needed for ddbox in to query by end user
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Property Sorted() As Boolean
        Get
            Return Me.cbxValueHelp.Sorted
        End Get
        Set(ByVal Value As Boolean)
            Me.cbxValueHelp.Sorted = Value
        End Set
    End Property

    ''' <summary>
    ''' ValidateValuesIfNeeded accepts non-existing master data when either this flag or the
    ''' dialog-wide flag is set.
    ''' </summary>
    Public Property IsNonExisitngMasterDataValuesSupported As Boolean
        Set(value As Boolean)
            pIsNonExistingMasterDataValuesSupported = value
        End Set
        Get
            Return pIsNonExistingMasterDataValuesSupported
        End Get
    End Property
End Class
