Imports System.Reflection

''' <summary>
''' The public pieces as a host uses them: the hierarchy selector with its dialog, the drop-down
''' box on a plain form, the settings dialog, the extended combo, the single drop-down and the
''' flags read from the registry and the host connection. Forms are shown without a modal loop;
''' a modal window that opens (the value dialog, a message box) is answered at once. The tests
''' change shared state (personal data folder, host connection, registry), so they run apart.
''' </summary>
Public Class PublicControlsTests
    Inherits PersonalDataTests

    ''' <summary>
    ''' Every form shown through Show is kept here, so Dispose closes it even when a test fails
    ''' partway through.
    ''' </summary>
    Private ReadOnly mForms As New List(Of Form)

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this connection is set before every test and
    ''' cleared again in Dispose.
    ''' </summary>
    Public Sub New()
        ' As the example host: connected, with a date mask, starting the dialog on single values.
        com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = New com.sap.bi.et.Communication.ServerConnection("dd.MM.yyyy", New Dictionary(Of String, String) From {{"ANA_DFT_SEL_SCR_SV", "X"}})
    End Sub

    ''' <summary>
    ''' The forms are disposed and the connection cleared before MyBase.Dispose restores the
    ''' personal data folder and deletes the temporary one.
    ''' </summary>
    Public Overrides Sub Dispose()
        For Each lForm As Form In mForms
            lForm.Dispose()
        Next
        com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = Nothing
        MyBase.Dispose()
    End Sub

#Region "Helpers"
    ''' <summary>A context on the characteristic with the options the example host sets.</summary>
    Private Shared Function HostContext(ByVal iName As String) As ISelContext
        ' HierMultiplicity is left at the factory default here; TypingBox sets it to None.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, iName)
        With lContext.SelectionObject
            .AllowValueHelp = True
            .AllowHistory = True
            .AllowFavourites = True
            .AllowVariables = True
            .ValueMultiplicity = SELTMultiplicity.Multiple
            .RangeMultiplicity = SELTMultiplicity.Multiple
        End With
        Return lContext
    End Function

    ''' <summary>Values of the characteristic as validated input, with their texts.</summary>
    Private Shared Function Values(ByVal iContext As ISelContext, ByVal iText As String) As ISelFullSelectedValues
        Dim lValid As ISelFullSelectedValues = Nothing
        Dim lInvalid As ISelFullSelectedValues = Nothing
        ' The characteristic is loaded before validation, so keys such as "DE" come back with
        ' texts such as "Germany".
        iContext.ValueSource.LoadInfoObject(iContext.SelectionObject.TechName, iContext.SelectionObject)
        ' Only the valid values are returned; "FR;IT" gives two of them.
        iContext.ValueSource.ValidateInputString(iText, iContext.SelectionObject, Nothing, lValid, lInvalid, "")
        Return lValid
    End Function

    Private Shared Function KeysOf(ByVal iValues As ISelFullSelectedValues) As String
        Dim lKeys As New List(Of String)
        For Each lValue As ISelFullSelectedValue In iValues
            ' Internal low values are joined with ";", for example "DE;IT"; an empty collection
            ' gives "".
            lKeys.Add(lValue.ValueLowInt)
        Next
        Return String.Join(";", lKeys)
    End Function

    ''' <summary>Writes the entries at the front of the user's history of the characteristic.</summary>
    Private Shared Sub SaveHistory(ByVal iContext As ISelContext, ByVal ParamArray iEntries As ISelPersonalValue())
        With iContext.ValueSource
            ' The stored history is loaded first, so existing entries are kept; each new entry
            ' goes to index 0, so with several entries the last one given ends up first.
            .LoadHistory(iContext.SelectionObject, Nothing, False)
            For Each lEntry As ISelPersonalValue In iEntries
                .History.Insert(0, lEntry)
            Next
            .SaveHistory(iContext.SelectionObject)
        End With
    End Sub

    Private Function Show(Of T As Form)(ByVal iForm As T) As T
        mForms.Add(iForm)
        ' Show is non-modal, so the test keeps control; DoEvents lets Load and the first layout
        ' run before any control is touched.
        iForm.Show()
        Application.DoEvents()
        Return iForm
    End Function

    ''' <summary>A drop-down box on a plain shown form, on the context.</summary>
    Private Function Box(ByVal iContext As ISelContext) As SelUICtrlDDBox
        ' The form is shown before the box is added, so the box has a window when SelectorContext
        ' is assigned last.
        Dim lForm As Form = Show(New Form())
        Dim lBox As New SelUICtrlDDBox()
        lBox.Width = 260
        lForm.Controls.Add(lBox)
        lBox.SelectorContext = iContext
        Return lBox
    End Function

    ''' <summary>Opens the box's drop-down as the user does and returns its entries.</summary>
    Private Shared Function DropDown(ByVal iBox As SelUICtrlDDBox) As List(Of SelComboBoxEntry)
        ' Opening the list as a user would lets the box fill its items; DoEvents runs that work
        ' before Items is read.
        iBox.cbxValueHelp.DroppedDown = True
        Application.DoEvents()
        Dim lEntries As New List(Of SelComboBoxEntry)
        For Each lEntry As SelComboBoxEntry In iBox.cbxValueHelp.Items
            lEntries.Add(lEntry)
        Next
        ' Closing the list again means the next call opens it anew.
        iBox.cbxValueHelp.DroppedDown = False
        Return lEntries
    End Function

    ''' <summary>Drops the box down and picks the entry of the value or value set iKey.</summary>
    Private Shared Sub Pick(ByVal iBox As SelUICtrlDDBox, ByVal iKey As String)
        For Each lEntry As SelComboBoxEntry In DropDown(iBox)
            ' An entry holds either a single value or a personal value set; values match on their
            ' internal key and sets on their display text, for example "South".
            Dim lValue As ISelFullSelectedValue = TryCast(lEntry.Value, ISelFullSelectedValue)
            Dim lSet As ISelPersonalValue = TryCast(lEntry.Value, ISelPersonalValue)
            If (lValue IsNot Nothing AndAlso lValue.ValueLowInt = iKey) OrElse (lSet IsNot Nothing AndAlso lSet.DisplayText = iKey) Then
                iBox.cbxValueHelp.SelectedItem = lEntry
                Return
            End If
        Next
        ' When nothing matches, the test fails with the missing key in the message.
        Throw New Xunit.Sdk.XunitException("no entry " & iKey)
    End Sub

    ''' <summary>Calls a form's or control's own (private) event handler, as its event does.</summary>
    Private Shared Sub Raise(ByVal iTarget As Object, ByVal iHandler As String, ByVal iArgs As EventArgs)
        ' The handler is looked up as a non-public instance method and called with the target
        ' itself as sender, as the event would call it.
        iTarget.GetType().GetMethod(iHandler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(iTarget, New Object() {iTarget, iArgs})
    End Sub

    ''' <summary>
    ''' Runs iAction; a modal window it opens is handed to iAnswer until iAnswer returns True (it
    ''' closes the window). A window still open after 30 s is cancelled. Returns the window seen.
    ''' </summary>
    Private Shared Function Answer(ByVal iAction As Action, ByVal iAnswer As Func(Of Form, Boolean)) As Form
        Dim lSeen As Form = Nothing
        Dim lStart As Date = Date.Now
        ' A Windows Forms Timer ticks through this thread's message loop, which keeps running
        ' inside the modal window's own loop; that is how iAnswer reaches the window while iAction
        ' is still blocked.
        Using lTimer As New Timer()
            lTimer.Interval = 100
            AddHandler lTimer.Tick,
                Sub()
                    ' OpenForms is copied first, because answering can close a form and change the
                    ' collection during the loop.
                    For Each lForm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                        ' Only visible modal windows count, so the forms the test showed through
                        ' Show are passed over.
                        If lForm.Modal AndAlso lForm.Visible Then
                            lSeen = lForm
                            ' A False answer is tried again on the next tick, 100 ms later; the
                            ' timer stops after the first True, and after 30 seconds the window is
                            ' closed with Cancel.
                            If iAnswer(lForm) Then
                                lTimer.Stop()
                            ElseIf (Date.Now - lStart).TotalSeconds > 30 Then
                                lForm.DialogResult = DialogResult.Cancel
                            End If
                        End If
                    Next
                End Sub
            ' The timer is started before iAction, because iAction does not return until the modal
            ' window has closed.
            lTimer.Start()
            iAction()
        End Using
        ' The result is the last modal window seen, or Nothing if none opened.
        Return lSeen
    End Function
#End Region

#Region "Hierarchy selector"
    ''' <summary>The selector on the host's context, and its dialog shown as ShowSelector shows it.</summary>
    Private Function HierarchyDialog(ByVal iSelector As SelUIHierarchySelector) As SelUIFormVariableHierarchy
        iSelector.SelectorContext = HostContext("0COUNTRY")
        ' The dialog is read from the selector's private field pSelHierDialog after the context is
        ' set, so it can be shown without a modal loop.
        Dim lDialog As SelUIFormVariableHierarchy = CType(GetType(SelUIHierarchySelector).GetField("pSelHierDialog", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(iSelector), SelUIFormVariableHierarchy)
        Return Show(lDialog)
    End Function

    Private Shared Sub PickName(ByVal iDialog As SelUIFormVariableHierarchy, ByVal iName As String, ByVal iVersion As String)
        For Each lEntry As SelComboBoxEntry In iDialog.cmbHierName.Items
            ' Name entries match on Key; the version combo is set directly with the string, so its
            ' items must be plain version strings.
            If lEntry.Key = iName Then
                iDialog.cmbHierName.SelectedItem = lEntry
                Exit For
            End If
        Next
        iDialog.cmbHierVersion.SelectedItem = iVersion
    End Sub

    ''' <summary>Presses OK, which must be enabled, and returns the selector's one selection.</summary>
    Private Shared Function Confirm(ByVal iDialog As SelUIFormVariableHierarchy, ByVal iSelector As SelUIHierarchySelector) As ISelFullSelectedValue
        ' OK is checked first because PerformClick does nothing on a disabled button.
        Assert.True(iDialog.btnOK.Enabled)
        iDialog.btnOK.PerformClick()
        Assert.Equal(1, iSelector.Selections.Count)
        Return iSelector.Selections(0)
    End Function

    <Fact>
    Public Sub HierarchySelectorReturnsTheChosenNameVersionAndDate()
        Dim lSelector As New SelUIHierarchySelector
        Dim lDialog As SelUIFormVariableHierarchy = HierarchyDialog(lSelector)
        PickName(lDialog, "REGIONS", "001")
        lDialog.rdbHierDate.Checked = True
        lDialog.vhpHierDate.Value = New Date(2024, 6, 30)
        Dim lValue As ISelFullSelectedValue = Confirm(lDialog, lSelector)
        ' The date picker's value comes back as HierDateTo in year-month-day digits with no
        ' separators.
        Assert.Equal({"REGIONS", "001", "20240630"}, {lValue.HierName, lValue.HierVersion, lValue.HierDateTo})
        ' A name picked from the list is flagged Value, not Variable.
        Assert.Equal(SELTLowHighFlag.Value, lValue.HierNameFlag)
    End Sub

    <Fact>
    Public Sub HierarchySelectorReturnsTheChosenVariables()
        Dim lSelector As New SelUIHierarchySelector
        Dim lDialog As SelUIFormVariableHierarchy = HierarchyDialog(lSelector)
        lDialog.rdbHierVariable.Checked = True
        Pick(lDialog.vhpHierVariables, "ZCOUNTRY_HIER")
        lDialog.rdbHierVersionVar.Checked = True
        ' With the version variable option on but no version variable picked yet, OK stays
        ' disabled.
        Assert.False(lDialog.btnOK.Enabled)
        Pick(lDialog.vhpHierVersionVariable, "ZHIER_VERS")
        lDialog.rdbHierDateVariable.Checked = True
        Pick(lDialog.vhpHierDateVariable, "ZKEYDATE")
        Dim lValue As ISelFullSelectedValue = Confirm(lDialog, lSelector)
        Assert.Equal({"ZCOUNTRY_HIER", "ZHIER_VERS", "ZKEYDATE"}, {lValue.HierName, lValue.HierVersion, lValue.HierDateTo})
        ' Each of the three parts came from a variable picker, so all three are flagged Variable.
        Assert.Equal({SELTLowHighFlag.Variable, SELTLowHighFlag.Variable, SELTLowHighFlag.Variable}, {lValue.HierNameFlag, lValue.HierVersionFlag, lValue.HierDateToFlag})
    End Sub

    <Fact>
    Public Sub TemporaryJoinEnablesOkOnlyOnceItIsChosen()
        Dim lSelector As New SelUIHierarchySelector
        Dim lDialog As SelUIFormVariableHierarchy = HierarchyDialog(lSelector)
        PickName(lDialog, "REGIONS", "000")
        lDialog.rdbTemporaryHier.Checked = True
        ' The temporary join option keeps OK disabled until a characteristic is picked; 0CALDAY
        ' then lands in TempHierValue next to the name.
        Assert.False(lDialog.btnOK.Enabled)
        Pick(lDialog.vhpTempHier, "0CALDAY")
        Dim lValue As ISelFullSelectedValue = Confirm(lDialog, lSelector)
        Assert.Equal({"0CALDAY", "REGIONS"}, {lValue.TempHierValue, lValue.HierName})
    End Sub

    <Fact>
    Public Sub NoHierarchyReturnsNoneAndCancelReturnsNothing()
        Dim lSelector As New SelUIHierarchySelector
        Dim lDialog As SelUIFormVariableHierarchy = HierarchyDialog(lSelector)
        PickName(lDialog, "REGIONS", "000")
        lDialog.btnCancel.PerformClick()
        ' Cancel leaves the selector with no selection, even though a name had been picked.
        Assert.Equal(0, lSelector.Selections.Count)

        lDialog = HierarchyDialog(New SelUIHierarchySelector)
        lDialog.rdbHierVariable.Checked = True
        ' With the variable option on and no variable picked, OK is enabled but gives an empty
        ' result; the dialog's own Selections is read because the second selector is not kept.
        Assert.True(lDialog.btnOK.Enabled)
        lDialog.btnOK.PerformClick()
        Assert.Equal(0, lDialog.Selections.Count)
    End Sub
#End Region

#Region "Drop-down box"
    <Fact>
    Public Sub DropDownListsTheHistoryWithTheEmptyEntryAndThePreSelection()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        ' The history holds NL, and the context preselects DE, so the list shows both.
        SaveHistory(lContext, SELConvert.ToPersonalValue(Values(lContext, "NL")(0), False))
        lContext.Selections = Values(lContext, "DE")
        Dim lBox As SelUICtrlDDBox = Box(lContext)
        Dim lChanges As Integer = 0
        AddHandler lBox.SelectionChanged, Sub(iSender As Object) lChanges += 1

        Dim lEntries As List(Of SelComboBoxEntry) = DropDown(lBox)
        ' The list starts with the empty entry, then the preselected DE, then the history entry
        ' NL, each shown as "Name [Key]".
        Assert.Equal({"", "Germany [DE]", "Netherlands [NL]"}, lEntries.ConvertAll(Function(iEntry As SelComboBoxEntry) iEntry.Text).ToArray())
        ' The counter is reset after opening the list, so only the pick below is counted.
        lChanges = 0
        lBox.cbxValueHelp.SelectedItem = lEntries(2)
        Assert.Equal(1, lChanges)
        Assert.Equal("NL", KeysOf(lBox.Selections))
    End Sub

    <Fact>
    Public Sub DropDownListsTenValuesWhenTheContextHasNoHistory()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        lContext.SelectionObject.AllowHistory = False
        ' Without history, the list holds the empty entry plus ten values, 11 in all.
        Assert.Equal(11, DropDown(Box(lContext)).Count)
    End Sub

    <Fact>
    Public Sub PickingAValueSetSelectsItsValues()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        Dim lValues As New SelPersonalValues("")
        For Each lValue As ISelFullSelectedValue In Values(lContext, "FR;IT")
            lValues.Add(SELConvert.ToPersonalValue(lValue, False))
        Next
        ' FR and IT are stored as the user favourite "South"; reloading makes Favourites(0) that
        ' stored set, which is then written to the history so the drop-down offers it.
        lContext.ValueSource.SaveUserFavourites(lContext.SelectionObject, lValues, "", "South")
        lContext.ValueSource.LoadFavourites(lContext.SelectionObject, Nothing, "U")
        SaveHistory(lContext, lContext.ValueSource.Favourites(0))
        Dim lBox As SelUICtrlDDBox = Box(lContext)

        Pick(lBox, "South")
        Assert.Equal("FR;IT", KeysOf(lBox.Selections))
    End Sub

    ''' <summary>A box that takes typed keys: editable, in key display, on a field without hierarchies.</summary>
    Private Function TypingBox(ByVal iText As String) As SelUICtrlDDBox
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        lContext.SelectionObject.HierMultiplicity = SELTMultiplicity.None
        Dim lBox As SelUICtrlDDBox = Box(lContext)
        lBox.IsEditable = True
        lBox.ChangeDisplayFormat(SELTPresentation.KeyOnly)
        ' The text is set directly rather than typed; the tests read Selections afterwards, which
        ' parses it.
        lBox.cbxValueHelp.Text = iText
        Return lBox
    End Function

    <Fact>
    Public Sub TypedKeysAreParsedWhenTheHostReadsTheSelections()
        Dim lBox As SelUICtrlDDBox = TypingBox("DE;FR")
        ' IsEditable switches the combo to the DropDown style, which accepts typing.
        Assert.Equal(ComboBoxStyle.DropDown, lBox.cbxValueHelp.DropDownStyle)
        Assert.Equal("DE;FR", KeysOf(lBox.Selections))
    End Sub

    <Fact>
    Public Sub AnUnknownTypedKeyShowsTheErrorIcon()
        Dim lBox As SelUICtrlDDBox = TypingBox("de;ZZ")
        lBox.ValidateUserEntries = True
        ' The lowercase "de" is accepted as DE, while ZZ is dropped from the selections and named
        ' in the error provider's text; ShowSelector then returns False.
        Assert.Equal("DE", KeysOf(lBox.Selections))
        Assert.Contains("ZZ", lBox.errProvider.GetError(lBox))
        Assert.False(lBox.ShowSelector())
    End Sub

    <Fact>
    Public Sub AValueOutsideMasterDataIsKeptWithAWarningWhereSupported()
        Dim lBox As SelUICtrlDDBox = TypingBox("ZZ")
        lBox.ValidateUserEntries = True
        ' With all three switches on, ZZ is kept even though it is not in the master data, but
        ' reading Selections opens a modal warning, so the read runs inside Answer and the warning
        ' is confirmed with OK.
        lBox.CheckAndAllowUserData = True
        lBox.IsNonExisitngMasterDataValuesSupported = True
        Dim lKeys As String = Nothing
        Dim lWarning As Form = Answer(Sub() lKeys = KeysOf(lBox.Selections),
                                      Function(iForm As Form)
                                          iForm.DialogResult = DialogResult.OK
                                          Return True
                                      End Function)
        Assert.Equal("Warning", lWarning.Text)
        Assert.Equal("ZZ", lKeys)
    End Sub

    <Fact>
    Public Sub CtrlKAndCtrlTSwitchBetweenKeyAndText()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        lContext.Selections = Values(lContext, "NL")
        Dim lBox As SelUICtrlDDBox = Box(lContext)
        lBox.cbxValueHelp.Focus()

        ' Pressing only the Control key leaves the focus in the combo.
        Raise(lBox, "cbxValueHelp_KeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Assert.True(lBox.cbxValueHelp.Focused)
        ' Ctrl+K shows the key, NL, and Ctrl+T shows the text, Netherlands.
        Raise(lBox, "cbxValueHelp_KeyDown", New KeyEventArgs(Keys.K Or Keys.Control))
        Assert.Equal("NL", lBox.cbxValueHelp.Text)
        Raise(lBox, "cbxValueHelp_KeyDown", New KeyEventArgs(Keys.T Or Keys.Control))
        Assert.Equal("Netherlands", lBox.cbxValueHelp.Text)
    End Sub

    <Fact>
    Public Sub TheValueHelpButtonReturnsTheDialogsSelectionIntoTheBox()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        lContext.Selections = Values(lContext, "DE")
        Dim lBox As SelUICtrlDDBox = Box(lContext)
        Dim lDialog As SelUIDialogForm = Nothing

        ' The value help button opens the dialog modally; the answer returns False until OK is
        ' enabled, so the timer retries, then adds IT, expands the dialog if the toggle offers
        ' More, and confirms.
        Answer(Sub() lBox.cmdValueHelp.PerformClick(),
               Function(iForm As Form)
                   lDialog = CType(iForm, SelUIDialogForm)
                   If Not lDialog.btnOK.Enabled Then Return False
                   Dim lAdded As New SelUISelection
                   lAdded.Add(SelUIUtil.ToSelectionItem(Values(lContext, "IT")(0), False, False))
                   lDialog.Controller.AddToSelection(lAdded)
                   If lDialog.btnToggleMoreLess.Visible AndAlso lDialog.btnToggleMoreLess.Text.StartsWith(SELTexts.More) Then
                       lDialog.btnToggleMoreLess.PerformClick()
                   End If
                   lDialog.btnOK.PerformClick()
                   Return True
               End Function)

        Assert.Equal("DE;IT", KeysOf(SelUIUtil.ConvertSelections(lDialog.ReturnSelection)))
        Assert.Equal("DE;IT", KeysOf(lBox.Selections))
        ' The box text lists each value as "Name [Key]" followed by ";", including a trailing one.
        Assert.Equal("Germany [DE];Italy [IT];", lBox.cbxValueHelp.Text)
    End Sub
#End Region

#Region "Settings dialog"
    ''' <summary>The context as the example's settings start loads it.</summary>
    Private Shared Function SettingsContext() As ISelContext
        ' The info object and settings are loaded as the real start does, so a second call reads
        ' back what an earlier dialog saved.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, "0COUNTRY")
        lContext.ValueSource.LoadInfoObject("0COUNTRY", lContext.SelectionObject)
        lContext.ValueSource.LoadSettings(lContext.SelectionObject)
        Return lContext
    End Function

    Private Function SettingsDialog(ByVal iContext As ISelContext) As SelUIFormSettingsDialog
        Dim lDialog As New SelUIFormSettingsDialog()
        lDialog.SelectorContext = iContext
        Return Show(lDialog)
    End Function

    Private Shared Sub SelectEntry(ByVal iCombo As ComboBox, ByVal iValue As Object)
        For Each lEntry As SelComboBoxEntry In iCombo.Items
            ' Values are compared with Equals, so a boxed enum matches the same member; with no
            ' match the selection is left as it was.
            If lEntry.Value.Equals(iValue) Then iCombo.SelectedItem = lEntry
        Next
    End Sub

    <Fact>
    Public Sub SettingsAreWrittenAndTheNextStartReadsThemBack()
        Dim lContext As ISelContext = SettingsContext()
        Dim lDialog As SelUIFormSettingsDialog = SettingsDialog(lContext)
        ' Each custom radio button comes before its combo or number box, which then supply the
        ' user setting.
        lDialog.rdbValCustom.Checked = True
        SelectEntry(lDialog.cmbDisplayType, SELTPresentation.Text)
        SelectEntry(lDialog.cmbTextType, SELTTextType.LongText)
        lDialog.rdbMaxValues.Checked = True
        lDialog.nudMaxValues.Value = 25
        lDialog.rdbCustReadMode.Checked = True
        SelectEntry(lDialog.cmbReadMode, SELTReadMode.MasterWithResults)
        lDialog.tbcSettings.SelectedTab = lDialog.tbpAttributes
        ' Layout check: the right panel fits inside its group, and the group fits inside the tab
        ' page.
        Assert.True(lDialog.pnlRight.Right <= lDialog.grpAttributes.Width AndAlso lDialog.grpAttributes.Right <= lDialog.tbpAttributes.Width)
        ' The second available attribute is moved across, and the second selected attribute is
        ' then moved to the top; after OK the visible attributes are read back in the order
        ' asserted below.
        lDialog.lsvAllAttributes.Items(1).Selected = True
        lDialog.btnToRight.PerformClick()
        lDialog.lsvSelectedAttributes.Items(1).Selected = True
        Raise(lDialog, "tbiSelMoveTop_Click", EventArgs.Empty)
        ' With saving checked, the settings also go to the personal data folder, which the fresh
        ' SettingsContext reads.
        lDialog.chkSaveSettings.Checked = True
        lDialog.btnOK.PerformClick()

        ' Both the edited context and a freshly loaded one must show the same settings.
        For Each lRead As ISelContext In {lContext, SettingsContext()}
            With lRead.SelectionObject
                ' The first element is cast to Object so that the array is an Object array holding
                ' three different enum types.
                Assert.Equal({SELTPresentation.Text, SELTTextType.LongText, SELTReadMode.MasterWithResults}, {CType(.UserSetPresentationType, Object), .TextType, .UserSetReadMode})
                Assert.Equal(25, .MaxRows)
                Dim lShown As New List(Of String)
                For Each lAttribute As ISelAttribute In .Attributes
                    If lAttribute.Visible Then lShown.Add(lAttribute.TechName)
                Next
                Assert.Equal({"0CURRENCY", "0CONTINENT"}, lShown.ToArray())
            End With
        Next
    End Sub

    ''' <summary>A host's characteristic that has no attribute collection.</summary>
    Private Class InfoObjectWithoutAttributes
        Inherits SelInfoObject
        Implements ISelInfoObject

        Public Sub New(ByVal iTechName As String)
            MyBase.New(iTechName)
        End Sub

        ''' <summary>
        ''' Shadows together with Implements makes the interface's Attributes return Nothing while
        ''' the base class member stays as it is.
        ''' </summary>
        Public Shadows ReadOnly Property Attributes() As ISelAttributes Implements ISelInfoObject.Attributes
            Get
                Return Nothing
            End Get
        End Property
    End Class

    <Fact>
    Public Sub SettingsOpenForACharacteristicWithoutAttributes()
        ' The context is built directly rather than through the factory, so its info object is
        ' this subclass.
        Dim lContext As ISelContext = New SelContext(New InfoObjectWithoutAttributes("0COUNTRY"), New SelGetMetaData(New SelRfcInterface))
        lContext.ValueSource.LoadInfoObject("0COUNTRY", lContext.SelectionObject)
        Dim lDialog As SelUIFormSettingsDialog = SettingsDialog(lContext)
        Assert.True(lDialog.Visible)
        ' Without attributes the dialog still opens, but without the attributes tab page.
        Assert.False(lDialog.tbcSettings.TabPages.Contains(lDialog.tbpAttributes))
    End Sub

    <Fact>
    Public Sub SettingsCustomReadModeWithoutAllowedModesTakesTheOneOffered()
        Dim lContext As ISelContext = SettingsContext()
        ' An empty list of allowed read modes is the case under test.
        CType(lContext.SelectionObject, SelInfoObject).AllowedReadModes = New SELTReadMode() {}
        Dim lDialog As SelUIFormSettingsDialog = SettingsDialog(lContext)
        lDialog.rdbCustReadMode.Checked = True
        lDialog.btnOK.PerformClick()
        ' A custom read mode with no allowed modes stores BookmarkState, the one mode the dialog
        ' offers.
        Assert.Equal(SELTReadMode.BookmarkState, lContext.SelectionObject.UserSetReadMode)
    End Sub

    <Fact>
    Public Sub SettingsCancelWritesNothing()
        Dim lContext As ISelContext = SettingsContext()
        Dim lDialog As SelUIFormSettingsDialog = SettingsDialog(lContext)
        lDialog.rdbAllValues.Checked = True
        lDialog.rdbValCustom.Checked = True
        ' Cancel discards both changes: MaxRows stays at 500 and the presentation stays at
        ' Default.
        lDialog.btnCancel.PerformClick()
        Assert.Equal(500, lContext.SelectionObject.MaxRows)
        Assert.Equal(SELTPresentation.Default, lContext.SelectionObject.UserSetPresentationType)
    End Sub
#End Region

#Region "Other public pieces"
    <Fact>
    Public Sub ExtendedComboWidensItsDropDownToItsLongestItem()
        Dim lForm As Form = Show(New Form())
        Dim lCombo As New SelUICtrlExtendedCombo()
        lCombo.Width = 80
        lForm.Controls.Add(lCombo)
        lCombo.Items.Add("x")
        ' The width is read after each open and close; with a single short item the drop-down
        ' keeps the combo's 80 pixels.
        lCombo.DroppedDown = True
        lCombo.DroppedDown = False
        Assert.Equal(80, lCombo.DropDownWidth)
        lCombo.Items.Add("Federal Republic of Germany and the United Kingdom")
        lCombo.DroppedDown = True
        lCombo.DroppedDown = False
        ' A long item widens the drop-down beyond 200 pixels on the next open.
        Assert.True(lCombo.DropDownWidth > 200)
    End Sub

    <Fact>
    Public Sub SingleDropDownGivesTheSelectedRow()
        Dim lContext As ISelContext = HostContext("0COUNTRY")
        Dim lValue As ISelFullSelectedValue = Values(lContext, "DE")(0)
        Dim lForm As Form = Show(New Form())
        Dim lDropDown As New SelSingleDropDown()
        lForm.Controls.Add(lDropDown)
        Dim lRows As New SelUITableRows()
        lRows.Add(New SelUITableRow(lValue, lContext.SelectionObject))
        lDropDown.pSelectionView.DisplayRows(lRows)
        ' The row wraps the value itself, and Selections(0) is that same object.
        Assert.Same(lValue, lDropDown.Selections(0))
    End Sub

    <Fact>
    Public Sub ServerFlagsReadTheRegistryFirstThenTheConnectionThenTheDefault()
        ' A unique flag name guarantees that no registry value or connection property exists for
        ' it before the test.
        Dim lFlag As String = "ZSELTEST_" & Guid.NewGuid().ToString("N")
        Dim lPath As String = "Software\SAP\BEx\Analyzer"
        ' The test records whether the parent key was missing, so Finally removes only what this
        ' test created.
        Dim lCreated As Boolean = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP") Is Nothing
        Dim lProperties As New Dictionary(Of String, String)
        Try
            com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = Nothing
            ' With no connection and no registry value, the one-argument check gives True, while
            ' the call with "X" and False gives False.
            Assert.True(SelUIUtil.CheckServerFlag(lFlag))
            Assert.False(SelUIUtil.CheckServerFlag(lFlag, "X", False))
            lProperties(lFlag) = "x"
            com.sap.bi.et.Communication.CommunicationFactory.SAPConnection = New com.sap.bi.et.Communication.ServerConnection("dd.MM.yyyy", lProperties)
            ' With the connection property set to lowercase "x", the one-argument check gives
            ' False, and passing "x" gives True.
            Assert.False(SelUIUtil.CheckServerFlag(lFlag))
            Assert.True(SelUIUtil.CheckServerFlag(lFlag, "x"))
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(lPath)
                lKey.SetValue(lFlag, "true")
            End Using
            ' A registry value "true" is read back and outranks the connection property, so the
            ' one-argument check turns True.
            Assert.Equal("true", SelUIUtil.GetRegistryValue(lFlag))
            Assert.True(SelUIUtil.CheckServerFlag(lFlag))
            Assert.False(SelUIUtil.CheckRegistryValue("N"))
        Finally
            ' Finally removes the test's value even when an assertion failed; DeleteValue and
            ' DeleteSubKeyTree with False do not throw when nothing is there.
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(lPath, True)
                If lKey IsNot Nothing Then lKey.DeleteValue(lFlag, False)
            End Using
            If lCreated Then Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\SAP", False)
        End Try
    End Sub
#End Region

End Class
