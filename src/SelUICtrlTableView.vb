' A Windows Forms user control that shows selector rows in one list view, with a lead column plus
' optional attribute columns. Each row gets an icon and text formatted by the current display mode
' and text type. Callers set columns with SetColumns, show a loading placeholder with
' DisplayLoadingRow, then fill rows with DisplayRows, which falls back to a no-value row when
' given nothing. ChangeDisplayMode later rewrites the texts of rows already shown. The busy cursor
' set while loading stays until DisplayRows or the no-value path restores it. User actions surface
' as argument-less events, and listeners read the choice back through SelectedRows, which hides
' the status placeholder rows.
Imports System.Windows.Forms
Imports System.Drawing

''' <summary> Description
''' ID:        cl_bi_selui_sel_tableview
''' Used For:  SelUICtrlTableView
''' </summary>
#Region "Class Declaration"
''' <summary>
''' The nested lvTableView is the only display surface; every item keeps its ISelUITableRow in Tag,
''' and the rest of the class reads rows back from there.
''' </summary>
Friend Class SelUICtrlTableView
    Inherits UserControl

#Region "Constants"
    ''' <summary>
    ''' Pixel widths used when attribute columns are present; cBORDER_WIDTH is subtracted from the
    ''' control width when the lead column is the only one.
    ''' </summary>
    Private Const cDEFAULT_CHAR_COL_WIDTH As Integer = 140
    Private Const cDEFAULT_ATTR_COL_WIDTH As Integer = 100
    Private Const cBORDER_WIDTH As Integer = 4

    ''' <summary>
    ''' Data format name under which a dragged ListViewItem is looked up in lvTableView_DragDrop; it
    ''' matches the type's full name.
    ''' </summary>
    Private Const cLISTVIEW_ITEM As String = "System.Windows.Forms.ListViewItem"
#End Region

#Region "Member Variables"

    ''' <summary>
    ''' GetDisplayText reads both of these for every row, so changing them alone does not update
    ''' rows already shown; ChangeDisplayMode sets both and then refreshes.
    ''' </summary>
    Private pDisplayMode As SelUIDisplayMode
    Private pDisplayTextType As com.sap.bi.et.selector.api.SELTTextType
    ''' <summary>
    ''' Created in Init but attached to the list view only on a column click.
    ''' </summary>
    Private pSortComparer As ListViewItemComparer
#End Region

#Region "Public Methods and Properties"

#Region "Setting Data"

#Region "SetColumns"

    ''' <summary>
    ''' Rebuilds all column headers but leaves rows as they are. With no attribute columns, the lead
    ''' column takes the control width minus cBORDER_WIDTH (Width 300 gives 296), and the Resize
    ''' handler keeps it so. Otherwise the lead column is 140 pixels and each attribute column 100,
    ''' so two attributes give 340 in all.
    ''' </summary>
    Public Sub SetColumns(ByVal iLeadColumn As ISelUITableColumn, ByVal iAttributeColumns As SelUITableColumns)

        With lvTableView
            .BeginUpdate()

            .Columns.Clear()

            Dim lCol As ColumnHeader = New ColumnHeader()

            ' lead column
            lCol.Text = iLeadColumn.Text
            If iAttributeColumns Is Nothing OrElse iAttributeColumns.Count = 0 Then
                lCol.Width = Width - cBORDER_WIDTH
            Else
                lCol.Width = cDEFAULT_CHAR_COL_WIDTH
            End If
            .Columns.Add(lCol)

            ' attribute columns
            If Not iAttributeColumns Is Nothing Then
                For Each lAttributeColumn As ISelUITableColumn In iAttributeColumns
                    lCol = New ColumnHeader()

                    lCol.Text = lAttributeColumn.Text
                    lCol.Width = cDEFAULT_ATTR_COL_WIDTH

                    .Columns.Add(lCol)
                Next
            End If

            .EndUpdate()
        End With
    End Sub

#End Region 'SetColumns

#Region "DisplayRows"

    ' display the passed rows
    ' In: iRows - SelUITableRows collection
    Public Sub DisplayRows(ByVal iRows As SelUITableRows)

        ' Nothing and an empty collection both end up as the single no-value status row, which
        ' also restores the default cursor.
        If iRows Is Nothing OrElse iRows.Count < 1 Then
            DisplayNoValueRow()
            Exit Sub
        End If

        With lvTableView

            .BeginUpdate()
            .Items.Clear()

            ' Each row becomes one item whose subitems come from GetDisplayText and whose Tag
            ' holds the row, so SelectedRows and SetItemDisplayText can read it back later.
            For Each lRow As ISelUITableRow In iRows

                Dim lText As String = lRow.Value.Text
                If TypeOf lRow.Tag Is com.sap.bi.et.selector.api.ISelSelectionValue Then
                    Dim lSelectorValue As com.sap.bi.et.selector.api.ISelSelectionValue = CType(lRow.Tag, com.sap.bi.et.selector.api.ISelSelectionValue)
                    Select Case pDisplayTextType
                        Case com.sap.bi.et.selector.api.SELTTextType.ShortText
                            lText = lSelectorValue.ShortText
                        Case com.sap.bi.et.selector.api.SELTTextType.MediumText
                            lText = lSelectorValue.MediumText
                        Case com.sap.bi.et.selector.api.SELTTextType.LongText
                            lText = lSelectorValue.LongText
                        Case Else
                            lText = lSelectorValue.DisplayText
                    End Select
                End If
                ' set DisplayText in Value
                SelUIGlobal.DisplayText(lRow.Value.Key, lText, Me.pDisplayMode, False)

                ' display record
                Dim lItem As ListViewItem = New ListViewItem(GetDisplayText(lRow), GetImageIndex(lRow))
                lItem.Tag = lRow
                lvTableView.Items.Add(lItem)

            Next

            .EndUpdate()
            ' Selecting the first item raises SelectedIndexChanged, so listeners get
            ' SelectedRowsChanged after a fill.
            If .Items.Count > 0 Then .Items(0).Selected = True

        End With

        ' Ends the busy cursor that DisplayLoadingRow set.
        DisplayDefault()

    End Sub

#End Region 'DisplayRows

#Region "DisplayLoadingRow"
    ' display the loading infos in the table
    Public Sub DisplayLoadingRow()

        ' Sets the busy cursor, then runs the list update on the control's own thread through
        ' Invoke, which waits until it finishes. The cursor stays busy until DisplayRows or
        ' DisplayNoValueRow calls DisplayDefault.
        DisplayBusy()

        Me.Invoke(New System.EventHandler(AddressOf Me.DisplayLoadingRow))
    End Sub

    ''' <summary>
    ''' EventHandler-shaped overload so it can be passed to Invoke; it replaces all items with one
    ''' loading status row whose key and text are both the loading text.
    ''' </summary>
    Private Sub DisplayLoadingRow(ByVal iSender As Object, ByVal iEvents As System.EventArgs)

        With lvTableView

            .BeginUpdate()
            .Items.Clear()

            Dim lRow As ISelUITableRow

            lRow = New SelUITableRow(New SelUIStatusValue(com.sap.bi.et.selector.api.SELTexts.LoadingValues, _
                                                          com.sap.bi.et.selector.api.SELTexts.LoadingValues, _
                                                          SelUIStatusType.Loading))

            ' set DisplayText in Value
            SelUIGlobal.DisplayText(lRow.Value.Key, lRow.Value.Text, pDisplayMode, False)

            Dim lItem As ListViewItem = New ListViewItem(GetDisplayText(lRow), GetImageIndex(lRow))
            lItem.Tag = lRow
            lvTableView.Items.Add(lItem)

            .EndUpdate()
            If .Items.Count > 0 Then .Items(0).Selected = True

        End With
    End Sub

#End Region 'DisplayLoadingRow

#End Region 'Setting Data


#Region "DisplayNoValueRow"
    ' set "No Value" status row
    Private Sub DisplayNoValueRow()

        ' Same single-row pattern as the loading row, but with the NoValues status, which
        ' GetImageIndex maps to image 99; SelectedRows filters this row out.
        With lvTableView
            .BeginUpdate()
            .Items.Clear()

            Dim lRow As ISelUITableRow

            lRow = New SelUITableRow(New SelUIStatusValue(com.sap.bi.et.selector.api.SELTexts.NoValues, _
                                                          com.sap.bi.et.selector.api.SELTexts.NoValues, _
                                                          SelUIStatusType.NoValues))

            ' set DisplayText in Value
            SelUIGlobal.DisplayText(lRow.Value.Key, lRow.Value.Text, pDisplayMode, False)

            Dim lItem As ListViewItem = New ListViewItem(GetDisplayText(lRow), GetImageIndex(lRow))
            lItem.Tag = lRow
            lvTableView.Items.Add(lItem)

            .EndUpdate()
            If .Items.Count > 0 Then .Items(0).Selected = True
        End With

        DisplayDefault()

    End Sub
#End Region

#Region "SelectedRows"
    ' get the selected rows
    Public ReadOnly Property SelectedRows() As SelUITableRows

        Get
            ' Builds a new collection on each read and skips status rows, so selecting only a
            ' placeholder yields an empty collection.
            Dim lRows As New SelUITableRows()

            For Each lItem As ListViewItem In lvTableView.SelectedItems
                Dim lRow As ISelUITableRow = CType(lItem.Tag, ISelUITableRow)
                If lRow.ValueType <> SelUIKeyTextValueType.StatusValue Then lRows.Add(lRow)
            Next
            Return lRows
        End Get

    End Property

#End Region 'SelectedRows

#Region "AllowMultipleSelection"

    Public Property AllowMultipleSelection() As Boolean
        Get
            Return lvTableView.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            lvTableView.MultiSelect = value
        End Set
    End Property

#End Region 'AllowMultipleSelection

#Region "ChangeDisplayMode"

    ' Change the DisplayMode of the Table 
    ' In: iMode - The new DisplayMode (key, key + text, text key)
    Public Sub ChangeDisplayMode(ByVal iMode As SelUIDisplayMode, Optional ByVal iTextType As com.sap.bi.et.selector.api.SELTTextType = Nothing)

        ' Mode and text type are stored first because SetItemDisplayText reads them through
        ' GetDisplayText. Omitting iTextType sets the text type to its enum zero value rather than
        ' keeping the previous one.
        pDisplayMode = iMode
        pDisplayTextType = iTextType
        With lvTableView

            .BeginUpdate()

            ' Existing items are rewritten in place, so their Tag, icon and selection stay as they
            ' were.
            For Each lItem As ListViewItem In .Items
                SetItemDisplayText(lItem)
            Next

            .EndUpdate()

        End With

    End Sub

#End Region 'ChangeDisplayMode

#End Region 'Public Methods and Properties

#Region "Public Events and Delegates"

    ''' <summary>
    ''' None of these events carries row data; listeners call SelectedRows to learn what is chosen.
    ''' </summary>
    Public Event SelectedRowsChanged()
    Public Event RowDoubleClicked()
    Public Event ItemsDragDropped()
    Public Event RowsMovedToRight()
    Public Event ContextMenuInvoked(ByVal iSender As Object, ByVal iEvents As MouseEventArgs)

#End Region 'Public Events and Delegates

#Region "Private Methods and Properties"


#Region "Constructors"

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init uses lvTableView.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' initialization
        Me.Init()

    End Sub

#End Region 'Constructors

#Region "Initialization"


    Private Sub Init()

        pSortComparer = New ListViewItemComparer()
        ' The indices returned by GetImageIndex refer to this shared list.
        lvTableView.SmallImageList = com.sap.bi.et.common.BExSharedImageList.SmallImageList

        pDisplayMode = SelUIDisplayMode.Default

        ' The EventHandler overloads are called directly here rather than through Invoke, since
        ' Control.Invoke needs a window handle, which a control still in its constructor may not
        ' have yet.
        DisplayBusy(Nothing, Nothing)
        DisplayLoadingRow(Nothing, Nothing)

    End Sub

#End Region 'Initialization


#Region "Event Handling"

    Private Sub SelUICtrlTableView_Resize(ByVal iSender As Object, ByVal iEvents As System.EventArgs) Handles MyBase.Resize
        ' Only a lone lead column follows the control width; once attribute columns exist,
        ' resizing leaves all widths alone.
        If lvTableView.Columns.Count = 1 Then lvTableView.Columns(0).Width = Width - cBORDER_WIDTH
    End Sub

#End Region 'Event Handling

#Region "Get"

    ' get the imagelist index for the passed table row
    Private Function GetImageIndex(ByVal iValue As ISelUITableRow) As Integer

        ' Returns an index into the shared small image list, where -1 shows no image; FixValue and
        ' FixLeafNode share 120.
        Select Case iValue.ValueType
            Case SelUIKeyTextValueType.FixValue
                Return 120

            Case SelUIKeyTextValueType.VariableValue
                Return 126

            Case SelUIKeyTextValueType.StatusValue
                ' For status rows the Tag is read as the SelUIStatusValue itself; only the
                ' NoValues status gets an image, so the loading row has none.
                Dim lStatus As SelUIStatusValue = CType(iValue.Tag, SelUIStatusValue)
                If lStatus.StatusType = SelUIStatusType.NoValues Then Return 99
                Return -1

            Case SelUIKeyTextValueType.FixNode
                Return 116

            Case SelUIKeyTextValueType.FixLeafNode
                Return 120

            Case Else
                Return -1
        End Select

    End Function

#End Region 'Get

#Region "Set"

    ' set display text for the passed list view items
    Private Sub SetItemDisplayText(ByVal iItem As ListViewItem)

        ' Reads the row back from the item's Tag, as stored by DisplayRows and the status-row
        ' builders.
        Dim lRow As SelUITableRow = CType(iItem.Tag, SelUITableRow)
        Dim lDisplayText() As String = GetDisplayText(lRow)
        Dim i As Integer
        If Not lDisplayText Is Nothing Then
            For Each lText As String In lDisplayText
                ' Subitems are matched by position: index 0 is the lead text, then the attribute
                ' texts in the order GetDisplayText produces them.
                Dim lSubitem As ListViewItem.ListViewSubItem = iItem.SubItems(i)
                If Not lSubitem Is Nothing Then lSubitem.Text = lText

                i += 1
            Next
        End If

    End Sub

#End Region 'Set

#Region "private"

    ' build DisplayText
    Private Function GetDisplayText(ByVal iRow As ISelUITableRow) As String()

        ' Holds the lead text at index 0 and up to 250 attribute texts; it is cut down to the used
        ' length at the end.
        Dim lDisplayText(250) As String
        Dim lAttributeIndex As Integer
        Dim txt As String = iRow.Value.Text
        ' For selector values the text type picks which text to show. A Nothing or blank choice
        ' falls back to the row's own text; for example, MediumText requested but blank gives
        ' Value.Text.
        If TypeOf (iRow.Tag) Is com.sap.bi.et.selector.api.ISelSelectionValue Then
            Dim lSelectorValue As com.sap.bi.et.selector.api.ISelSelectionValue = CType(iRow.Tag, com.sap.bi.et.selector.api.ISelSelectionValue)
            Select Case pDisplayTextType
                Case com.sap.bi.et.selector.api.SELTTextType.ShortText
                    txt = lSelectorValue.ShortText
                Case com.sap.bi.et.selector.api.SELTTextType.MediumText
                    txt = lSelectorValue.MediumText
                Case com.sap.bi.et.selector.api.SELTTextType.LongText
                    txt = lSelectorValue.LongText
                Case Else
                    txt = lSelectorValue.DisplayText
            End Select
            If txt Is Nothing OrElse txt.Trim() = "" Then
                txt = iRow.Value.Text
            End If
        End If
        ' lead record
        lDisplayText(0) = SelUIGlobal.DisplayText(iRow.Value.Key, txt, pDisplayMode, False)

        ' attribute values
        For Each lAttributeValue As SelUIKeyTextValue In iRow.AttributeValues
            lAttributeIndex += 1
            lDisplayText(lAttributeIndex) = SelUIGlobal.DisplayText(lAttributeValue.Key, lAttributeValue.Text, pDisplayMode, False)
        Next
        ' With two attribute values lAttributeIndex ends at 2, leaving a three-element array; with
        ' none, only the lead text remains.
        ReDim Preserve lDisplayText(lAttributeIndex)

        Return lDisplayText
    End Function

#End Region 'private

#Region "Display Mode"

    Private Sub DisplayBusy()

        ' Marshals the cursor change onto the control's thread and waits for it.
        Me.Invoke(New System.EventHandler(AddressOf Me.DisplayBusy))

    End Sub

    Private Sub DisplayBusy(ByVal iSender As Object, ByVal iEvents As System.EventArgs)

        Me.Cursor = SelUIUtil.DisplayBusy()
    End Sub


    ''' <summary>
    ''' Counterpart of DisplayBusy, also run through Invoke; it ends the busy state started by
    ''' DisplayLoadingRow.
    ''' </summary>
    Private Sub DisplayDefault()
        Me.Invoke(New System.EventHandler(AddressOf Me.delDisplayDefault))
    End Sub
    Private Sub delDisplayDefault(ByVal iSender As Object, ByVal iEvents As System.EventArgs)
        Me.Cursor = SelUIUtil.DisplayDefault()
    End Sub


#End Region 'Display Mode


    ' set all the items to "selected" 
    Private Sub SelectAllItems()

        ' Marks every item, including a status placeholder; SelectedRows drops such rows again.
        For Each lItem As ListViewItem In lvTableView.Items
            lItem.Selected = True
        Next

    End Sub

#Region "Interrupt Handling"

    Private Sub lvTableView_SelectedIndexChanged(ByVal iSender As System.Object, ByVal iEvents As System.EventArgs) Handles lvTableView.SelectedIndexChanged

        ' Forwarded for each selection change the list view reports, including those made from
        ' code, such as selecting the first item after a fill.
        RaiseEvent SelectedRowsChanged()

    End Sub

    Private Sub lvTableView_DoubleClick(ByVal iSender As System.Object, ByVal iEvents As System.EventArgs) Handles lvTableView.DoubleClick

        RaiseEvent RowDoubleClicked()

    End Sub

    Private Sub lvTableView_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles lvTableView.KeyDown
        ' Right arrow with Alt, Ctrl or Shift raises RowsMovedToRight and returns before the
        ' select-all check; plain Right is left to the list view.
        If (iEvents.KeyCode = Keys.Right) Then
            If (iEvents.Alt OrElse iEvents.Control OrElse iEvents.Shift) Then

                RaiseEvent RowsMovedToRight()
                Exit Sub

            End If
        End If

        ' Ctrl+A selects all, and so does Ctrl+NumPad1. Each item that changes raises
        ' SelectedIndexChanged, so SelectedRowsChanged may fire once per item.
        If iEvents.Control AndAlso (iEvents.KeyCode = Keys.A Or iEvents.KeyCode = Keys.NumPad1) Then
            SelectAllItems()
        End If

    End Sub
    Private Sub lvTableView_ItemDrag(ByVal iSender As System.Object, ByVal iEvents As System.Windows.Forms.ItemDragEventArgs) Handles lvTableView.ItemDrag

        ' Starts a move drag carrying the single dragged ListViewItem, which lvTableView_DragDrop
        ' on this or another table recognizes through cLISTVIEW_ITEM.
        DoDragDrop(iEvents.Item, DragDropEffects.Move)

    End Sub

    Private Sub lvTableView_DragDrop(ByVal iSender As System.Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles lvTableView.DragDrop

        ' A ListViewItem dropped onto its own list view raises nothing; an item from another list
        ' view, or data in any other format, raises ItemsDragDropped.
        If iEvents.Data.GetDataPresent(cLISTVIEW_ITEM, False) Then
            Dim lItem As ListViewItem = CType(iEvents.Data.GetData(cLISTVIEW_ITEM), ListViewItem)
            If Not lItem Is Nothing AndAlso Not lItem.ListView Is lvTableView Then RaiseEvent ItemsDragDropped()

        Else
            RaiseEvent ItemsDragDropped()
        End If
    End Sub

    Private Sub lvTableView_DragEnter(ByVal iSender As System.Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles lvTableView.DragEnter

        ' Accepts every drag as Move whatever the data, so all drops reach lvTableView_DragDrop.
        iEvents.Effect = DragDropEffects.Move

    End Sub

    Private Sub lvTableView_MouseUp(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.MouseEventArgs) Handles lvTableView.MouseUp

        If iEvents.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Passes the list view as sender along with its mouse arguments, so the location is
            ' relative to the list view.
            RaiseEvent ContextMenuInvoked(iSender, iEvents)
        End If

    End Sub

    Private Sub lvTableView_ColumnClick(ByVal iSender As System.Object, ByVal iEvents As System.Windows.Forms.ColumnClickEventArgs) Handles lvTableView.ColumnClick

        ' The comparer is attached at every column click, not before: Mono's ListView sorts on every add
        ' with an unstable sort, and a comparer that returns 0 would scramble the loaded order.
        lvTableView.ListViewItemSorter = pSortComparer
        ' set sort column for comparer
        pSortComparer.ColumnIndex = iEvents.Column

        ' set sort order for comparer (toggle)
        pSortComparer.SortingOrder = IIf(lvTableView.Sorting = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)

        ' Ascending becomes Descending, while None or Descending becomes Ascending, so the first
        ' click sorts ascending. The state is shared across columns, so clicking a second column
        ' after an ascending sort sorts it descending. Assigning Sorting makes the list view sort
        ' with pSortComparer.
        lvTableView.Sorting = pSortComparer.SortingOrder

    End Sub

#End Region 'Interrupt Handling

#Region "class ListViewItemComparer"

    ''' <summary>
    ''' Compares two ListViewItems by the text of subitem ColumnIndex with String.Compare;
    ''' Descending negates the result, and None treats all items as equal.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Both fields are set by lvTableView_ColumnClick before each sort.
        ''' </summary>
        Friend ColumnIndex As Integer = 0
        Friend SortingOrder As SortOrder = SortOrder.None

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Select Case SortingOrder

                Case SortOrder.None
                    Return 0

                Case SortOrder.Ascending
                    Return String.Compare(CType(x, ListViewItem).SubItems(ColumnIndex).Text, _
                                    CType(y, ListViewItem).SubItems(ColumnIndex).Text)

                Case SortOrder.Descending
                    Return -String.Compare(CType(x, ListViewItem).SubItems(ColumnIndex).Text, _
                                    CType(y, ListViewItem).SubItems(ColumnIndex).Text)

                Case Else
                    Return 0

            End Select

        End Function
    End Class

#End Region 'class ListViewItemComparer

#End Region 'Private Methods and Properties

End Class
#End Region 'Class Declaration
