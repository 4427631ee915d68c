Imports com.sap.bi.et.selector.api

Partial Public Class SelUICtrlDDBox
    Inherits System.Windows.Forms.UserControl
    Implements com.sap.bi.et.selector.api.ISelSelector

    Dim pIsNonExistingMasterDataValuesSupported As Boolean = False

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

    Private Sub cbxValueHelp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cbxValueHelp.TextChanged
        ' This runs before the ignore check, so program refills also mark validation as pending.
        ' Every path that writes the text itself clears the flag again afterwards. Empty text
        ' clears the dirty mark; any other text sets it.
        pValidationRequired = True
        If IsHierEditable OrElse IsVarNodeToResolve Then
            If Not pIgnoreTextChangedEvent Then
                ' If Text is equal to Empty
                If cbxValueHelp.Text = "" Then
                    SetDirty = False
                Else
                    SetDirty = True
                End If
            End If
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

#Region "FILLCOMBO"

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

#End Region

#Region "Context Changed"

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
                    SelUIUtil.ValidateTextString = cbxValueHelp.Text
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

End Class
