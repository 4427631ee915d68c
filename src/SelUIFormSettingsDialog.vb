' Lets the user edit how a selection object held by an ISelContext is displayed: the presentation
' and text type, how many values are read, the read mode, and which attributes are shown and in
' what order. The context must be set through SelectorContext before the form is shown, because
' Load runs Init, which reads pContext.SelectionObject in nearly every step. Init fills the combo
' boxes and lists first and then sets the radio buttons from the object's user settings. Each
' radio button enables or disables its dependent controls through an On... method. Attributes move
' between the two list views by buttons, pictures, drag and drop, or modified arrow keys, and the
' selected list can be reordered. OK writes every setting back to the selection object, can
' persist them through the context's ValueSource, and closes; Cancel only closes.
Imports System.Drawing.Text
Imports com.sap.bi.et.selector.api
Imports com.sap.bi.et.common
Imports Syncfusion.Windows.Forms.Tools.XPMenus
Imports Syncfusion.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms

Public Class SelUIFormSettingsDialog

    ''' <summary>
    ''' Context whose SelectionObject is read when the form loads and written on OK. It is assigned
    ''' only through SelectorContext and ChangeContext, and every Init step dereferences it, so it
    ''' must be set before Load.
    ''' </summary>
    Private pContext As ISelContext

#Region "Init"
    ''' <summary>
    ''' Only builds the designer controls. Data is loaded in the Load handler, so the caller can
    ''' assign SelectorContext between construction and showing the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Mono measures the designer's font 6 pixels wide instead of 5 and widens the controls,
        ' so that the pages' groups outgrew their pages (as in SelUIDialogForm).
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Me.AutoScale = False
    End Sub

    ''' <summary>
    ''' Runs once, when the form is first shown. This is the point where pContext must already be
    ''' valid.
    ''' </summary>
    Private Sub SelUIFormSettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Init()
    End Sub

#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' CheckedChanged fires both when the radio becomes checked and when it is cleared, so this one
    ''' handler enables and also disables the attribute controls.
    ''' </summary>
    Private Sub rdbCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCustom.CheckedChanged
        OnCustomAttributesSelected()
    End Sub
    ''' <summary>
    ''' The arrow button and the arrow picture run the same add, as do the pair below for removal.
    ''' </summary>
    Private Sub btnToRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToRight.Click
        OnMoveToRight()
    End Sub
    Private Sub picToLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picToLeft.Click
        OnMoveToLeft()
    End Sub

    Private Sub picToRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picToRight.Click
        OnMoveToRight()
    End Sub

    Private Sub btnToLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToLeft.Click
        OnMoveToLeft()
    End Sub

    ''' <summary>
    ''' Nothing is written to the selection object here; all writes happen in OnOkClick, so closing
    ''' discards every edit.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelClick()

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOkClick()
    End Sub

    ''' <summary>
    ''' Fires on the custom radio only, but because its standard partner clears it, switching back
    ''' to the standard radio also ends up here.
    ''' </summary>
    Private Sub rdbValCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbValCustom.CheckedChanged
        OnCustomDisplaySelected()
    End Sub
    Private Sub rdbMaxValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbMaxValues.CheckedChanged
        OnMaxValuesSelected()
    End Sub
    Private Sub rdbCustReadMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCustReadMode.CheckedChanged
        OnCustomReadModeSelected()
    End Sub
    Private Sub lsvSelectedAttributes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvSelectedAttributes.SelectedIndexChanged
        OnSelectedAttrChanged()
    End Sub
    Private Sub lsvSelectedAttributes_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvSelectedAttributes.EnabledChanged
        OnSelectedAttributesEnabled()
    End Sub
    Private Sub tbMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveUp.Click
        OnMoveOneUp()
    End Sub
    Private Sub tbMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveDown.Click
        OnMoveOneDown()
    End Sub
    Private Sub tbiSelMoveBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveBottom.Click
        OnMoveToBottom()
    End Sub

    Private Sub tbiSelMoveTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbiSelMoveTop.Click
        OnMoveToTop()
    End Sub
    Private Sub cmbDisplayType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDisplayType.SelectedIndexChanged
        OnDisplayTypeChanged()
    End Sub
#End Region

#Region "Drag Drop Event Handlers"
    ''' <summary>
    ''' Both lists accept every drag as a move. The drop handlers then check whether the payload is
    ''' a ListViewItem and where it came from.
    ''' </summary>
    Private Sub lsvAllAttributes_DragEnter(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles lsvAllAttributes.DragEnter, lsvSelectedAttributes.DragEnter
        iEvents.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Acts only when the dropped item came from the other list. The removal uses the selected
    ''' list's current SelectedItems, not the dragged item alone.
    ''' </summary>
    Private Sub lsvAllAttributes_DragDrop(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles lsvAllAttributes.DragDrop
        Dim lItem As System.Windows.Forms.ListViewItem
        If iEvents.Data.GetDataPresent("System.Windows.Forms.ListViewItem", False) Then
            lItem = DirectCast(iEvents.Data.GetData("System.Windows.Forms.ListViewItem"), System.Windows.Forms.ListViewItem)
            If lItem IsNot Nothing Then
                If Not lItem.ListView Is lsvAllAttributes Then
                    OnMoveToLeft()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An item dragged in from the other list adds the all-list's selection and stops. An item
    ''' dragged within this list is reordered to the position of the item under the cursor.
    ''' </summary>
    Private Sub lsvSelectedAttributes_DragDrop(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles lsvSelectedAttributes.DragDrop
        Dim lSourceItem As ListViewItem
        Dim lTargetItem As ListViewItem
        Dim lSourceIndex, lTargetIndex As Integer
        Dim lMoveCount As Integer = 0
        ' This default only matters once lMoveCount is positive, because one of the two
        ' comparisons below then overwrites it.
        Dim lMode As SelUIItemMove = SelUIItemMove.Up
        Dim lPoint As Point

        If iEvents.Data.GetDataPresent("System.Windows.Forms.ListViewItem", False) Then
            lSourceItem = CType(iEvents.Data.GetData("System.Windows.Forms.ListViewItem"), System.Windows.Forms.ListViewItem)
            If lSourceItem IsNot Nothing Then
                If Not lSourceItem.ListView Is lsvSelectedAttributes Then
                    OnMoveToRight()
                    Exit Sub
                End If
            End If

            ' The drag event reports screen coordinates, and GetItemAt needs client coordinates.
            lPoint = lsvSelectedAttributes.PointToClient(New Point(iEvents.X, iEvents.Y))
            lTargetItem = lsvSelectedAttributes.GetItemAt(lPoint.X, lPoint.Y)
            ' Dropping on empty space below the last item finds no target item, so nothing is
            ' moved.
            If lTargetItem IsNot Nothing And lSourceItem IsNot Nothing Then
                lTargetIndex = lsvSelectedAttributes.Items.IndexOf(lTargetItem)
                lSourceIndex = lsvSelectedAttributes.Items.IndexOf(lSourceItem)
                ' Example: source at index 1 and target at index 4 give lMoveCount 3 and mode
                ' Down, so MoveSelectionItem places the item at index 4.
                If lTargetIndex > lSourceIndex Then
                    lMoveCount = lTargetIndex - lSourceIndex
                    lMode = SelUIItemMove.Down
                End If
                If lSourceIndex > lTargetIndex Then
                    lMoveCount = lSourceIndex - lTargetIndex
                    lMode = SelUIItemMove.Up
                End If
                ' Equal indexes (dropping an item on itself) leave lMoveCount at 0 and the list
                ' unchanged.
                If lMoveCount > 0 Then
                    MoveOnDrag(lSourceItem, lMode, lMoveCount)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both lists start the drag with the ListViewItem itself as data. The drop handlers look it up
    ''' under its type name "System.Windows.Forms.ListViewItem".
    ''' </summary>
    Private Sub lsvAllAttributes_ItemDrag(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.ItemDragEventArgs) Handles lsvAllAttributes.ItemDrag, lsvSelectedAttributes.ItemDrag
        DoDragDrop(iEvents.Item, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Right arrow adds only together with Alt, Ctrl or Shift, so the plain arrow keys keep their
    ''' usual navigation inside the list.
    ''' </summary>
    Private Sub lsvAllAttributes_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles lsvAllAttributes.KeyDown
        If iEvents.KeyCode = Keys.Right Then
            If iEvents.Alt Or iEvents.Control Or iEvents.Shift Then
                OnMoveToRight()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left arrow removes only with a modifier key, mirroring the right-arrow rule on the other
    ''' list.
    ''' </summary>
    Private Sub lsvSelectedAttributes_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles lsvSelectedAttributes.KeyDown
        If iEvents.KeyCode = Keys.Left Then
            If iEvents.Alt Or iEvents.Control Or iEvents.Shift Then
                OnMoveToLeft()
            End If

        End If
    End Sub

#End Region ' Drag Drop Event Handler
#Region "Private Helper & Init Methods"
    ''' <summary>
    ''' Index 1 is whichever page is second in the tab control at the time. Which page that is can
    ''' vary, because InitDialogView may remove the attributes page.
    ''' </summary>
    Private Sub tbcSettings_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbcSettings.SelectedIndexChanged
        If tbcSettings.SelectedIndex = 1 Then
            CheckReadMode()
        End If
    End Sub

    ''' <summary>
    ''' Only warns and changes no setting. When the default read mode is in effect and the object's
    ''' ReadMode is not allowed by its AllowedReadModes, a message names that mode.
    ''' </summary>
    Private Sub CheckReadMode()
        If rdbDefaultReadMode.Checked Then
            If Not SELConvert.IsReadModeAllowed(pContext.SelectionObject.AllowedReadModes, pContext.SelectionObject.ReadMode) Then
                MsgBox(SELTexts.InvalidReadMode(SELConvert.ToScreenAllowedReadMode(pContext.SelectionObject.ReadMode)), MsgBoxStyle.OkOnly, SELTexts.ReadModeSetting)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Order matters. InitAllowedTexts must fill cmbTextType before InitDisplayTypes sets
    ''' cmbDisplayType.SelectedIndex, because that raises OnDisplayTypeChanged, which sets
    ''' cmbTextType.SelectedIndex to 0. The combos and the attribute list must be filled before
    ''' InitDefaultSelections selects entries in them and reads rdbCustom.Checked.
    ''' </summary>
    Private Sub Init()

        InitImages()

        InitTexts()

        InitDialogView()

        InitAllowedTexts()
        InitDisplayTypes()
        InitReadModes()
        InitAttributeList()
        InitDefaultSelections()

        InitHelp()
    End Sub

    Private Sub InitHelp()
        hlpSelSettingsForm.HelpNamespace = SELHelp.GetHelpForSettingsForm
        hlpSelSettingsForm.SetHelpNavigator(Me, HelpNavigator.Index)
    End Sub

    ''' <summary>
    ''' Reads SelectorContext, which returns pContext, so this also depends on the context being
    ''' set.
    ''' </summary>
    Private Sub InitTexts()
        Text = SELTexts.SettingsWindowTitle
        tbpGeneral.Text = SELTexts.GeneralDisplaySettings
        tbpAttributes.Text = SELTexts.ValueHelpSettings
        tbpRestrictions.Text = SELTexts.ValueRestrictionSettings


        grpValues.Text = SELTexts.DisplayValuesAs

        ' The default options show in parentheses what "default" means. For example, the read-mode
        ' radio below shows the object's current ReadMode.
        rdbValStandard.Text = SELTexts.Default + " ( " + SELTexts.Text + " )"
        rdbValCustom.Text = SELTexts.Custom

        lblDisplayType.Text = SELTexts.DisplayAs
        lblTextType.Text = SELTexts.TextTypeLabel
        grpMaxValues.Text = SELTexts.NoOfDisplayedValues
        grpReadModes.Text = SELTexts.ReadModeSetting
        rdbAllValues.Text = SELTexts.AllValues
        rdbMaxValues.Text = SELTexts.MaximumNumber

        chkSaveSettings.Text = SELTexts.UseSettings

        grpAttributes.Text = SELTexts.DisplayAttributes

        rdbStandard.Text = SELTexts.Default + " ( " + SELTexts.NoAttributes + " )"
        rdbCustom.Text = SELTexts.Custom

        lblChangeOrder.Text = SELTexts.ChangeOrder

        btnOK.Text = SELTexts.Ok
        btnCancel.Text = SELTexts.Cancel
        rdbDefaultReadMode.Text = SELTexts.Default + " ( " + SELConvert.ToScreenAllowedReadMode(SelectorContext.SelectionObject.ReadMode) + " )"
        rdbCustReadMode.Text = SELTexts.Custom

        ttSettings.SetToolTip(btnToLeft, SELTexts.RemoveFromSelection)
        ttSettings.SetToolTip(picToLeft, SELTexts.RemoveFromSelection)
        ttSettings.SetToolTip(btnToRight, SELTexts.AddToSelection)
        ttSettings.SetToolTip(picToRight, SELTexts.AddToSelection)

        ttSettings.SetToolTip(btnOK, SELTexts.OkToolTip)
        ttSettings.SetToolTip(btnCancel, SELTexts.CancelToolTip)

        ' Set Accessible Texts

        btnToLeft.AccessibleDescription = SELTexts.RemoveFromSelection
        picToLeft.AccessibleDescription = SELTexts.RemoveFromSelection
        btnToRight.AccessibleDescription = SELTexts.AddToSelection
        picToRight.AccessibleDescription = SELTexts.AddToSelection
        cmbTextType.AccessibleName = lblTextType.Text
        cmbReadMode.AccessibleName = rdbCustReadMode.Text
        nudMaxValues.AccessibleName = rdbMaxValues.Text
        nudMaxValues.AccessibleRole = AccessibleRole.StaticText
        nudMaxValues.AccessibleDescription = rdbMaxValues.Text
        btnToLeft.AccessibleName = SELTexts.RemoveFromSelection
        picToLeft.AccessibleName = SELTexts.RemoveFromSelection
        btnToRight.AccessibleName = SELTexts.AddToSelection
        picToRight.AccessibleName = SELTexts.AddToSelection
        lvcSelectedAttributes.Text = SELTexts.DisplayedAttributes
        lvcAllAttribute.Text = SELTexts.AllAttributes
    End Sub
    ''' <summary>
    ''' Clears the arrow buttons' captions so that only their pictures show. Images and toolbar
    ''' icons are taken by fixed index from the shared small image list.
    ''' </summary>
    Private Sub InitImages()
        btnToRight.Text = String.Empty
        picToRight.Image = BExSharedImageList.SmallImageList.Images(20)
        btnToLeft.Text = String.Empty
        picToLeft.Image = BExSharedImageList.SmallImageList.Images(19)

        tbiSelMoveUp.Tooltip = SELTexts.UpToolTip
        tbiSelMoveUp.ImageList = BExSharedImageList.SmallImageList
        tbiSelMoveUp.ImageIndex = 22
        tbiSelMoveDown.Tooltip = SELTexts.DownToolTip
        tbiSelMoveDown.ImageList = BExSharedImageList.SmallImageList
        tbiSelMoveDown.ImageIndex = 18
        tbiSelMoveTop.Tooltip = SELTexts.TopToolTip
        tbiSelMoveTop.ImageList = BExSharedImageList.SmallImageList
        tbiSelMoveTop.ImageIndex = 21
        tbiSelMoveBottom.Tooltip = SELTexts.BottomToolTip
        tbiSelMoveBottom.ImageList = BExSharedImageList.SmallImageList
        tbiSelMoveBottom.ImageIndex = 17
        tbiDisplay.Tooltip = SELTexts.DisplayKeyText
        tbiDisplay.ImageList = BExSharedImageList.SmallImageList
        tbiDisplay.ImageIndex = 30
    End Sub
    ''' <summary>
    ''' The attributes page is kept only when the object has at least one attribute. The Contains
    ''' checks keep the page from being added twice or removed when it is absent.
    ''' </summary>
    Private Sub InitDialogView()

        Dim lShowAttributes As Boolean

        lShowAttributes = Not (pContext.SelectionObject.Attributes Is Nothing) AndAlso pContext.SelectionObject.Attributes.Count > 0

        tbpAttributes.Visible = lShowAttributes
        If lShowAttributes AndAlso Not tbcSettings.Contains(tbpAttributes) Then
            tbcSettings.TabPages.Add(tbpAttributes)
        End If

        If Not lShowAttributes AndAlso tbcSettings.Contains(tbpAttributes) Then
            tbcSettings.TabPages.Remove(tbpAttributes)
        End If

        ' Saving starts unchecked each time the dialog opens, so settings are persisted only when
        ' the user ticks it.
        chkSaveSettings.Checked = False

    End Sub
    ''' <summary>
    ''' Key is always offered. Text, TextKey and KeyText are added only when at least one of long,
    ''' medium or short text is allowed, since they need a text.
    ''' </summary>
    Private Sub InitDisplayTypes()
        Dim lEntry As SelComboBoxEntry

        cmbDisplayType.Items.Clear()

        ' Bug 1531915 : Default Setting is always "Key"

        lEntry = New SelComboBoxEntry
        lEntry.Key = SELTPresentation.Key
        lEntry.Text = SELConvert.ToScreenPresentationText(SELTPresentation.Key)
        lEntry.Value = SELTPresentation.Key

        cmbDisplayType.Items.Add(lEntry)

        If pContext.SelectionObject.AllowedTextTypes.LongText OrElse pContext.SelectionObject.AllowedTextTypes.MediumText _
            OrElse pContext.SelectionObject.AllowedTextTypes.ShortText Then

            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTPresentation.Text
            lEntry.Text = SELConvert.ToScreenPresentationText(SELTPresentation.Text)
            lEntry.Value = SELTPresentation.Text

            cmbDisplayType.Items.Add(lEntry)

            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTPresentation.TextKey
            lEntry.Text = SELConvert.ToScreenPresentationText(SELTPresentation.TextKey)
            lEntry.Value = SELTPresentation.TextKey

            cmbDisplayType.Items.Add(lEntry)

            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTPresentation.KeyText
            lEntry.Text = SELConvert.ToScreenPresentationText(SELTPresentation.KeyText)
            lEntry.Value = SELTPresentation.KeyText

            cmbDisplayType.Items.Add(lEntry)

        End If

        If cmbDisplayType.Items.Count > 0 Then
            ' Selecting index 0 raises SelectedIndexChanged and so OnDisplayTypeChanged, which
            ' needs cmbTextType to be filled already.
            cmbDisplayType.SelectedIndex = 0
        End If
        cmbDisplayType.Enabled = rdbValCustom.Checked
    End Sub

    ''' <summary>
    ''' Standard is always the first entry. Short, medium and long text follow only when the object
    ''' allows them, so index 0 is always Standard. OnDisplayTypeChanged relies on that when it
    ''' resets the text type.
    ''' </summary>
    Private Sub InitAllowedTexts()
        Dim lEntry As SelComboBoxEntry

        cmbTextType.Items.Clear()

        lEntry = New SelComboBoxEntry
        lEntry.Key = SELTTextType.Standard
        lEntry.Text = SELConvert.ToScreenTextTypeText(SELTTextType.Standard)
        lEntry.Value = SELTTextType.Standard

        cmbTextType.Items.Add(lEntry)

        If pContext.SelectionObject.AllowedTextTypes.ShortText Then
            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTTextType.ShortText
            lEntry.Text = SELConvert.ToScreenTextTypeText(SELTTextType.ShortText)
            lEntry.Value = SELTTextType.ShortText

            cmbTextType.Items.Add(lEntry)

        End If

        If pContext.SelectionObject.AllowedTextTypes.MediumText Then
            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTTextType.MediumText
            lEntry.Text = SELConvert.ToScreenTextTypeText(SELTTextType.MediumText)
            lEntry.Value = SELTTextType.MediumText

            cmbTextType.Items.Add(lEntry)

        End If


        If pContext.SelectionObject.AllowedTextTypes.LongText Then
            lEntry = New SelComboBoxEntry
            lEntry.Key = SELTTextType.LongText
            lEntry.Text = SELConvert.ToScreenTextTypeText(SELTTextType.LongText)
            lEntry.Value = SELTTextType.LongText

            cmbTextType.Items.Add(lEntry)

        End If

        If cmbTextType.Items.Count > 0 Then
            cmbTextType.SelectedIndex = 0
        End If
        cmbTextType.Enabled = rdbValCustom.Checked
    End Sub

    ''' <summary>
    ''' Every attribute goes into the all-attributes list. Visible ones also go into the selected
    ''' list. Both items carry the same ISelAttribute as Tag, and IsAttributeSelected uses that
    ''' shared reference to detect duplicates.
    ''' </summary>
    Private Sub InitAttributeList()

        Dim lObjects As ICollection
        Dim lItemAll As ListViewItem
        Dim lItemSel As ListViewItem
        Dim lAttribute As ISelAttribute
        lsvAllAttributes.Items.Clear()
        lsvSelectedAttributes.Items.Clear()

        lObjects = pContext.SelectionObject.Attributes
        ' Without an attribute collection both lists stay empty, as InitDialogView expects.
        If lObjects Is Nothing Then Return
        For Each lAttribute In lObjects
            lItemAll = New ListViewItem(lAttribute.DisplayText)
            lItemAll.Tag = lAttribute
            lsvAllAttributes.Items.Add(lItemAll)

            If lAttribute.Visible Then
                lItemSel = New ListViewItem(lAttribute.DisplayText)
                lItemSel.Tag = lAttribute
                lsvSelectedAttributes.Items.Add(lItemSel)
            End If
        Next


        ' A non-empty selected list means the object already has a custom attribute choice, so the
        ' custom radio starts checked.
        If lsvSelectedAttributes.Items.Count > 0 Then
            rdbCustom.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' The On... calls after checking a standard radio are needed because checking a standard radio
    ''' raises no event on its custom partner when that partner was already unchecked. Without them
    ''' the dependent controls would keep their designer state.
    ''' </summary>
    Private Sub InitDefaultSelections()
        Dim isCustomAttSetting As Boolean = False

        ' Presentation Type
        If pContext.SelectionObject.UserSetPresentationType = SELTPresentation.Default Then
            rdbValStandard.Checked = True
            OnCustomDisplaySelected()
        Else
            rdbValCustom.Checked = True
            Call SelectItem(cmbDisplayType, CType(pContext.SelectionObject.UserSetPresentationType, Integer))
            Call SelectItem(cmbTextType, CType(pContext.SelectionObject.TextType, Integer))
        End If

        ' Max values

        If (pContext.SelectionObject.MaxRows < 0) Then
            rdbAllValues.Checked = True
            OnMaxValuesSelected()
        Else
            rdbMaxValues.Checked = True
            nudMaxValues.Value = pContext.SelectionObject.MaxRows
        End If

        ' Readmode Setting
        If CType(pContext.SelectionObject.UserSetReadMode, Integer) = SELTReadMode.Default Then
            rdbDefaultReadMode.Checked = True
            OnCustomReadModeSelected()
        Else
            rdbCustReadMode.Checked = True
            Call SelectItem(cmbReadMode, CType(pContext.SelectionObject.UserSetReadMode, Integer))
        End If

        ' Attributes
        If tbcSettings.Contains(tbpAttributes) Then
            Dim lObjects As ICollection
            Dim lAttribute As ISelAttribute
            Dim lItemSel As ListViewItem

            lsvSelectedAttributes.Items.Clear()
            If rdbCustom.Checked Then
                lObjects = pContext.SelectionObject.Attributes
                For Each lAttribute In lObjects
                    If lAttribute.Visible Then
                        lItemSel = New ListViewItem(lAttribute.DisplayText)
                        lItemSel.Tag = lAttribute
                        lsvSelectedAttributes.Items.Add(lItemSel)
                        isCustomAttSetting = True
                    End If
                Next
            End If

            ' With no visible attribute, the dialog falls back to the standard choice and
            ' explicitly disables the attribute controls.
            If isCustomAttSetting Then
                rdbCustom.Checked = True
            Else
                rdbStandard.Checked = True
                rdbCustom.Checked = False
                OnCustomAttributesSelected()
            End If
        End If

    End Sub


    ' Init Read Modes
    Private Sub InitReadModes()
        ' Only Master, MasterWithResults and ReadDispatched from AllowedReadModes are offered,
        ' after the fixed first entry. Master needs a non-offline execution mode and no
        ' VHParameters. Example: allowed {Master, ReadDispatched} in OfflineData mode yields the
        ' entries BookmarkState and ReadDispatched.
        Dim lEntry As SelComboBoxEntry

        cmbReadMode.Items.Clear()

        ' bug 1560970
        lEntry = New SelComboBoxEntry
        ' BookmarkState is always the first entry and is selected, so the list is never empty
        ' and has a selection even with no allowed read modes.
        lEntry.Key = SELTReadMode.BookmarkState
        lEntry.Text = SELConvert.ToScreenAllowedReadMode(SELTReadMode.BookmarkState)
        lEntry.Value = SELTReadMode.BookmarkState

        cmbReadMode.Items.Add(lEntry)

        ' Without allowed read modes the list holds only the first entry, which is selected before
        ' returning.
        If pContext.SelectionObject.AllowedReadModes Is Nothing OrElse pContext.SelectionObject.AllowedReadModes.Length < 1 Then
            cmbReadMode.SelectedIndex = 0
            Return
        End If

        For Each lReadMode In pContext.SelectionObject.AllowedReadModes
            If (lReadMode = SELTReadMode.Master Or lReadMode = SELTReadMode.MasterWithResults _
             Or lReadMode = SELTReadMode.ReadDispatched) Then
                If (lReadMode = SELTReadMode.Master) Then
                    If (pContext.ExecutionMode <> SELTExecutionMode.OfflineData AndAlso pContext.SelectionObject.VHParameters Is Nothing) Then
                        ' Jumps to the shared add code below for an accepted Master. A rejected
                        ' Master skips to the next mode instead.
                        GoTo AddReadMode
                    Else
                        Continue For
                    End If

                End If
AddReadMode:
                lEntry = New SelComboBoxEntry
                lEntry.Key = CType(lReadMode, Integer)
                lEntry.Text = SELConvert.ToScreenAllowedReadMode(lReadMode)
                lEntry.Value = lReadMode

                cmbReadMode.Items.Add(lEntry)
            End If
        Next
        If cmbReadMode.Items.Count > 0 Then
            cmbReadMode.SelectedIndex = 0
        End If

    End Sub


#End Region
#Region "Helper Methods"
    ''' <summary>
    ''' Selects the first entry whose Key matches. With no match, the combo keeps the selection made
    ''' during init, which is index 0.
    ''' </summary>
    Private Sub SelectItem(ByVal iCombobox As System.Windows.Forms.ComboBox, ByVal iItem As String)
        Dim lItem As SelComboBoxEntry

        For Each lItem In iCombobox.Items
            If lItem.Key = (iItem) Then
                iCombobox.SelectedItem() = lItem
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' Appends clones of the all-list's selected items that are not already present. Clones keep
    ''' the same Tag reference, so an attribute can appear only once in the selected list.
    ''' </summary>
    Private Sub AddToSelectedAttributes(ByVal iItems As System.Windows.Forms.ListView.SelectedListViewItemCollection)
        Dim lSelectedItem As ListViewItem


        If iItems Is Nothing OrElse iItems.Count < 1 Then
            Return
        End If

        For Each lSelectedItem In iItems
            If Not IsAttributeSelected(lSelectedItem) Then
                ' does not currently exists --> add
                lsvSelectedAttributes.Items.Add(CType(lSelectedItem.Clone, ListViewItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares Tags by reference. This only works because every item built for one attribute
    ''' shares its ISelAttribute instance.
    ''' </summary>
    Private Function IsAttributeSelected(ByVal iItem As ListViewItem) As Boolean
        Dim lItem As ListViewItem

        For Each lItem In lsvSelectedAttributes.Items
            If lItem.Tag Is iItem.Tag Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Removes only items that actually belong to the selected list; items from anywhere else are
    ''' ignored.
    ''' </summary>
    Private Sub RemoveFromSelectedAttributes(ByVal iItems As System.Windows.Forms.ListView.SelectedListViewItemCollection)
        Dim lSelectedItem As ListViewItem

        If iItems Is Nothing OrElse iItems.Count < 1 Then
            Return
        End If

        For Each lSelectedItem In iItems
            If lsvSelectedAttributes.Items.Contains(lSelectedItem) Then
                lsvSelectedAttributes.Items.Remove(lSelectedItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only stores the context. The controls are filled from it in Init when the form loads.
    ''' </summary>
    Private Sub ChangeContext(ByVal iContext As ISelContext)

        pContext = iContext
    End Sub


    ''' <summary>
    ''' The footer with the move toolbar is usable only when the list is enabled and exactly one
    ''' item is selected. This matches the guard in each move method.
    ''' </summary>
    Private Sub ChangeBottomPanelStatus()
        If (lsvSelectedAttributes.Enabled AndAlso lsvSelectedAttributes.SelectedItems.Count = 1) Then
            pnlAreaSelFooter.Enabled = True
        Else
            pnlAreaSelFooter.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Persists through the context's ValueSource. It is called from OnOkClick only after the
    ''' object has been updated, so the new values are the ones saved.
    ''' </summary>
    Private Sub SaveSettings()
        pContext.ValueSource.SaveSettings(pContext.SelectionObject)
    End Sub
#End Region
#Region "On Control Event Methods"
    ''' <summary>
    ''' Greys out both lists and the arrow controls when the standard attribute setting is chosen.
    ''' The footer is re-evaluated because it depends on the list's Enabled state.
    ''' </summary>
    Private Sub OnCustomAttributesSelected()

        Dim lIsCustomAttributes As Boolean
        lIsCustomAttributes = rdbCustom.Checked

        lsvAllAttributes.Enabled = lIsCustomAttributes
        lsvSelectedAttributes.Enabled = lIsCustomAttributes
        btnToLeft.Enabled = lIsCustomAttributes
        btnToRight.Enabled = lIsCustomAttributes
        picToRight.Enabled = lIsCustomAttributes
        picToLeft.Enabled = lIsCustomAttributes

        ChangeBottomPanelStatus()
        If (lIsCustomAttributes) Then

            lsvAllAttributes.BackColor = SystemColors.Window
            lsvSelectedAttributes.BackColor = SystemColors.Window

        Else
            lsvAllAttributes.BackColor = SystemColors.InactiveBorder
            lsvSelectedAttributes.BackColor = SystemColors.InactiveBorder
        End If
    End Sub
    ''' <summary>
    ''' Reapplies the text-type rule, since the text-type combo must follow both the display type
    ''' and this radio.
    ''' </summary>
    Private Sub OnCustomDisplaySelected()
        cmbDisplayType.Enabled = rdbValCustom.Checked

        OnDisplayTypeChanged()
    End Sub

    Private Sub OnMoveToRight()
        AddToSelectedAttributes(lsvAllAttributes.SelectedItems)
    End Sub
    Private Sub OnMoveToLeft()
        RemoveFromSelectedAttributes(lsvSelectedAttributes.SelectedItems)
    End Sub
    ''' <summary>
    ''' The move commands act only when exactly one item is selected and the list can take focus;
    ''' with several or no items selected they do nothing.
    ''' </summary>
    Private Sub OnMoveOneUp()

        If lsvSelectedAttributes.SelectedItems.Count <> 1 Or Not lsvSelectedAttributes.CanFocus Then
            Return
        End If
        Dim lSelItem As ListViewItem = lsvSelectedAttributes.SelectedItems(0)
        MoveSelectionItem(lSelItem, SelUIItemMove.Up)
    End Sub

    ''' <summary>
    ''' Requires exactly one selected item in the list, but it moves the dragged item that was
    ''' passed in.
    ''' </summary>
    Private Sub MoveOnDrag(ByVal iItem As ListViewItem, ByVal iMove As SelUIItemMove, ByVal iNoOfPositions As Integer)
        If lsvSelectedAttributes.SelectedItems.Count <> 1 Then
            Return
        End If
        MoveSelectionItem(iItem, iMove, iNoOfPositions)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole selected list with the item at its new index. If the item is not in the
    ''' list, nothing changes. The target index is clamped to 0..Count-1, so oversized drags and
    ''' moves at the edges stop at the ends. Items are re-added as clones that keep their Tags, and
    ''' the moved item is selected again afterwards.
    ''' </summary>
    Private Sub MoveSelectionItem(ByVal pSelItem As System.Windows.Forms.ListViewItem, ByVal pMove As SelUIItemMove, Optional ByVal iNoOfPositions As Integer = 1)
        Dim lpSelAttributes As ArrayList
        Dim lpSelItemNew As System.Windows.Forms.ListViewItem
        Dim lpSelItemOld As System.Windows.Forms.ListViewItem
        Dim lpOldIndex As Integer
        Dim lpNewIndex As Integer
        Dim lpIndex As Integer
        Dim lpMinIndex As Integer
        Dim lpMaxIndex As Integer

        lpSelAttributes = New ArrayList
        lpMinIndex = 0
        lpMaxIndex = lsvSelectedAttributes.Items.Count - 1

        For lpIndex = lpMinIndex To lpMaxIndex
            lpSelItemOld = lsvSelectedAttributes.Items(lpIndex)

            If lpSelItemOld Is pSelItem Then
                Exit For
            End If
        Next
        ' If the item was not found, the loop leaves lpIndex at lpMaxIndex + 1, which the next
        ' check treats as "absent".
        lpOldIndex = lpIndex

        If lpOldIndex > lpMaxIndex Then
            Exit Sub
        End If

        Select Case pMove
            Case SelUIItemMove.Up
                lpNewIndex = lpOldIndex - iNoOfPositions

            Case SelUIItemMove.Down
                lpNewIndex = lpOldIndex + iNoOfPositions

            Case SelUIItemMove.Top

                lpNewIndex = lpMinIndex
            Case SelUIItemMove.Bottom

                lpNewIndex = lpMaxIndex
        End Select

        If lpNewIndex < lpMinIndex Then
            lpNewIndex = lpMinIndex
        End If

        If lpNewIndex > lpMaxIndex Then
            lpNewIndex = lpMaxIndex
        End If

        For lpIndex = lpMinIndex To lpMaxIndex
            lpSelItemOld = lsvSelectedAttributes.Items(lpIndex)

            If Not lpSelItemOld Is pSelItem Then
                ' Clone SelItem
                lpSelItemNew = pSelItem.Clone
                If lpSelAttributes.Count = lpNewIndex Then
                    lpSelAttributes.Add(lpSelItemNew)
                End If
                lpSelAttributes.Add(CType(lpSelItemOld.Clone, ListViewItem))
                If lpSelAttributes.Count = lpNewIndex Then
                    lpSelAttributes.Add(lpSelItemNew)
                End If
            End If
        Next

        ' A list holding only the moved item produces nothing to rebuild, so it is left as is and
        ' its item is reselected.
        If lpSelAttributes.Count > 0 Then
            lsvSelectedAttributes.Items.Clear()
        End If

        For Each lpSelItemOld In lpSelAttributes
            Dim lItem As ListViewItem = lpSelItemOld.Clone
            lsvSelectedAttributes.Items.Add(lItem)
        Next

        ' Reselecting keeps the footer enabled, so repeated clicks keep moving the same attribute.
        lsvSelectedAttributes.Items(lpNewIndex).Selected = True
    End Sub
    Private Sub OnMoveOneDown()
        If lsvSelectedAttributes.SelectedItems.Count <> 1 Or Not lsvSelectedAttributes.CanFocus Then
            Return
        End If
        Dim lSelItem As ListViewItem = lsvSelectedAttributes.SelectedItems(0)
        MoveSelectionItem(lSelItem, SelUIItemMove.Down)
    End Sub
    Private Sub OnMoveToTop()
        If lsvSelectedAttributes.SelectedItems.Count <> 1 Or Not lsvSelectedAttributes.CanFocus Then
            Return
        End If
        Dim lSelItem As ListViewItem = lsvSelectedAttributes.SelectedItems(0)
        MoveSelectionItem(lSelItem, SelUIItemMove.Top)
    End Sub
    Private Sub OnMoveToBottom()
        If lsvSelectedAttributes.SelectedItems.Count <> 1 Or Not lsvSelectedAttributes.CanFocus Then
            Return
        End If
        Dim lSelItem As ListViewItem = lsvSelectedAttributes.SelectedItems(0)
        MoveSelectionItem(lSelItem, SelUIItemMove.Bottom)
    End Sub

    Private Sub OnCancelClick()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes every tab's state into the selection object and then closes. Negative MaxRows (-1)
    ''' means all values. StartMode is always reset to default.
    ''' </summary>
    Private Sub OnOkClick()
        ' Presentation type
        If rdbValCustom.Checked Then
            pContext.SelectionObject.UserSetPresentationType = CType((CType(cmbDisplayType.SelectedItem, SelComboBoxEntry)).Value, SELTPresentation)
            pContext.SelectionObject.TextType = CType(CType(cmbTextType.SelectedItem(), SelComboBoxEntry).Value, SELTTextType)
        Else
            pContext.SelectionObject.UserSetPresentationType = SELTPresentation.Default
        End If

        ' Max values

        If rdbMaxValues.Checked = True Then
            pContext.SelectionObject.MaxRows = Convert.ToInt32(nudMaxValues.Value)
        Else
            pContext.SelectionObject.MaxRows = -1
        End If

        ' Readmode Setting
        If rdbCustReadMode.Checked Then
            pContext.SelectionObject.UserSetReadMode = CType(CType(cmbReadMode.SelectedItem, SelComboBoxEntry).Value, SELTReadMode)
        Else
            pContext.SelectionObject.UserSetReadMode = SELTReadMode.Default
        End If


        ' Attributes
        If pContext.SelectionObject.Attributes IsNot Nothing Then
            For Each lAtt As ISelAttribute In pContext.SelectionObject.Attributes
                lAtt.Visible = False
            Next
        End If

        If rdbCustom.Checked Then
            Dim lSelItem As ListViewItem
            Dim lSAtt As ISelAttribute
            Dim lAtt As ISelAttribute
            Dim lIndex As Integer
            ' Only input can be passed in selected Attributes
            For lIndex = 0 To lsvSelectedAttributes.Items.Count - 1
                lSelItem = lsvSelectedAttributes.Items(lIndex)
                lSAtt = CType(lSelItem.Tag, ISelAttribute)
                If pContext.SelectionObject.Attributes.Contains(lSAtt.TechName) Then
                    lAtt = pContext.SelectionObject.Attributes(lSAtt.TechName)
                    pContext.SelectionObject.Attributes.Remove(lAtt)
                    lAtt.Visible = True
                    lAtt.Position = lIndex
                    pContext.SelectionObject.Attributes.Insert(lIndex, lAtt)
                End If
            Next
        End If
        ' Set Startmode to default
        pContext.SelectionObject.StartMode = SELTStartMode.Default

        If chkSaveSettings.Checked Then
            SaveSettings()

        End If

        Me.Close()

    End Sub

    Private Sub OnSelectedAttrChanged()

        ChangeBottomPanelStatus()

    End Sub
    Private Sub OnMaxValuesSelected()

        nudMaxValues.Enabled = rdbMaxValues.Checked
    End Sub
    Private Sub OnCustomReadModeSelected()

        cmbReadMode.Enabled = rdbCustReadMode.Checked
    End Sub
    Private Sub OnSelectedAttributesEnabled()
        ChangeBottomPanelStatus()

    End Sub
    ''' <summary>
    ''' Key presentation needs no text, so the text type is forced to Standard (index 0) and locked.
    ''' Any other presentation re-enables it and makes sure something is selected. The final check
    ''' keeps the text type locked whenever the display type itself is locked.
    ''' </summary>
    Private Sub OnDisplayTypeChanged()

        If CType(CType(cmbDisplayType.SelectedItem, SelComboBoxEntry).Value, SELTPresentation) = SELTPresentation.Key Then
            cmbTextType.SelectedIndex = 0

            cmbTextType.Enabled = False
        Else
            If Not cmbTextType.Enabled Then
                cmbTextType.Enabled = True

                If (cmbTextType.Items.Count > 1 AndAlso cmbTextType.SelectedIndex < 0) Then
                    cmbTextType.SelectedIndex = 0
                End If
            End If
        End If

        If Not cmbDisplayType.Enabled Then
            cmbTextType.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Assigning the same instance again does nothing. The context must be assigned before the form
    ''' loads, because Init and InitTexts read it.
    ''' </summary>
    Public Property SelectorContext() As ISelContext
        Get
            Return pContext
        End Get
        Set(ByVal value As ISelContext)
            If Not pContext Is value Then
                Call ChangeContext(value)
            End If
        End Set
    End Property

#End Region
End Class
