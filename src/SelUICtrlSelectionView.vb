Option Explicit On 
Option Strict On

Imports com.sap.bi.et.common
Imports com.sap.bi.et.bex.selector

''' <summary>
''' Shows the selection items as top-level nodes, with each node's Tag holding its item. This
''' control never reorders nodes itself; reorders are only reported through ItemsRearranged.
''' </summary>
Friend Class SelUICtrlSelectionView
    Inherits System.Windows.Forms.UserControl

#Region " Events "

    'public events to notify when Selected items has been changed
    Public Event SelectedItemsChanged()

    'Events for drag-drop
    Public Event ItemsDragDropped()
    ''' <summary>
    ''' Raised only with iNoOfPositions above 0.
    ''' </summary>
    Public Event ItemsRearranged(ByVal iMove As SelUIItemMove, ByVal iNoOfPositions As Integer)
    ''' <summary>
    ''' Also raised for Delete and for Left with Alt, Ctrl or Shift.
    ''' </summary>
    Public Event SelectedItemsDoubleClicked()

#End Region

#Region " Class Variables "

    Private pDisplayMode As SelUIDisplayMode

    'Class objects associated with Implementation of Drag and drop for rearranging items
    Private pThtHighlightTracker As Syncfusion.Windows.Forms.Tools.TreeViewAdvDragHighlightTracker = Nothing
    ''' <summary>
    ''' The node being dragged within this tree, or Nothing. Set in mTree_DragOver and read when
    ''' allowed drop positions are queried.
    ''' </summary>
    Private pCurrentSourceNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = Nothing

#End Region

#Region " Property Get Set "

    '-----------------------------------------------------------------------------------------
    'property SelectedItems

    'Exposes the selected items to the parent form as SelUISelection. If no items found, it
    'returns an empty SelUISelection
    '-----------------------------------------------------------------------------------------
    Public Property SelectedItems() As SelUISelection
        Get
            Dim vSelection As New SelUISelection
            Dim vTreeNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv

            ' Items come back in SelectedNodes order, and each one is the node's Tag object
            ' itself.
            For Each vTreeNode In mTree.SelectedNodes
                vSelection.Add(CType(vTreeNode.Tag, ISelUISelectionItem))
            Next

            Return vSelection
        End Get
        Set(ByVal value As SelUISelection)
            ' Only top-level nodes are matched, by object reference. A null or empty value
            ' passes an empty collection to SetSelectedNodes.
            Dim vTreeNodeColl As New Syncfusion.Windows.Forms.Tools.TreeNodeAdvCollection

            'loop through all treenodes and add the item nodes in the selected items
            'to the collection
            Call GetSelectionItemNodes(value, mTree.Nodes, vTreeNodeColl)

            'Update the tree with selected nodes
            mTree.BeginUpdate()
            mTree.SetSelectedNodes(vTreeNodeColl)
            mTree.EndUpdate()

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'DisplaySelection

    'Exposes method to display the selection in the treeview
    '-----------------------------------------------------------------------------------------
    Public Sub DisplaySelection(ByVal iSelection As ISelUISelection)
        Dim vSelItem As ISelUISelectionItem
        Dim vSelUISelection As SelUISelection
        Dim vTreeNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv

        'get the currently selected items in a seperate variable
        'as the clear method removes all selected nodes
        vSelUISelection = SelectedItems

        ' A null or empty iSelection leaves the tree empty.
        With mTree
            'prevent user iteraction while the tree is being populated
            .BeginUpdate()

            'remove all nodes
            .Nodes.Clear()

            'merge result set with selection items
            If Not iSelection Is Nothing AndAlso iSelection.Count > 0 Then

                For Each vSelItem In iSelection
                    'create nodes
                    vTreeNode = CreateTreeNodeFromSelectionItem(vSelItem)

                    'add new node to second column
                    .Nodes.Add(vTreeNode)
                Next

                .Root.Expand()
            End If

            'resume drawing
            .EndUpdate()
        End With

        ' Reselection matches by reference, so only items whose same object instances appear
        ' in iSelection are selected again.
        SelectedItems = vSelUISelection

    End Sub

    Public Property DisplayMode() As SelUIDisplayMode
        Get
            Return pDisplayMode
        End Get
        Set(ByVal value As SelUIDisplayMode)
            ' Setting the current mode does nothing, so texts are rebuilt only on a real
            ' change. Init starts at Default.
            If value <> pDisplayMode Then
                ChangeDisplayMode(value)
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'mTree_AfterSelect
    'raise event to the parent form    
    '-----------------------------------------------------------------------------------------
    Private Sub mTree_AfterSelect(ByVal iSender As Object, ByVal iEvents As System.EventArgs) Handles mTree.AfterSelect
        RaiseEvent SelectedItemsChanged()
    End Sub

#End Region

#Region " Private Helper functions "

    '-----------------------------------------------------------------------------------------
    'Init
    '   Initialize this control
    '-----------------------------------------------------------------------------------------
    Private Sub Init()
        ' The cast requires SelUICtrlTree to derive from TreeViewAdv.
        With CType(mTree, Syncfusion.Windows.Forms.Tools.TreeViewAdv)
            .ImageList = BExSharedImageList.SmallImageList
            .ShowRootLines = True
            .SelectionMode = Syncfusion.Windows.Forms.Tools.TreeSelectionMode.MultiSelectSameLevel
        End With
        pDisplayMode = SelUIDisplayMode.Default

        'initialize the HightLightTracker for Drag Drop operations
        pThtHighlightTracker = New Syncfusion.Windows.Forms.Tools.TreeViewAdvDragHighlightTracker(mTree)
        ' Attached once per instance. The handler reads pCurrentSourceNode, which is set in
        ' mTree_DragOver.
        AddHandler pThtHighlightTracker.QueryAllowedPositionsForNode, AddressOf TreeDragDrop_QueryAllowedPositionsForNode
    End Sub

    '-----------------------------------------------------------------------------------------
    'CreateNodeFromSelectionItem
    '   Create a new tree node with the given text which has its tag 
    '   set to the given selection item
    '-----------------------------------------------------------------------------------------
    Private Function CreateTreeNodeFromSelectionItem(ByVal iSelItem As ISelUISelectionItem) As Syncfusion.Windows.Forms.Tools.TreeNodeAdv
        Dim vTreeNode As New Syncfusion.Windows.Forms.Tools.TreeNodeAdv

        vTreeNode.Tag = iSelItem
        ' The Tag must be set first because SetNodeDisplayText reads the item from it. A new
        ' node has no children, so no recursion is needed.
        SetNodeDisplayText(vTreeNode, False)

        'use common code of mapping - could also be done locally
        mTree.SetNodeImageIndex(vTreeNode, SelUIGlobal.GetImageIndexFromSelType(iSelItem))

        Return vTreeNode
    End Function

    '------------------------------------------------------------------------------------------
    'ChangeDisplayMode
    'switches between the modes key,name and key(name) by iterating through all nodes
    '------------------------------------------------------------------------------------------
    Private Sub ChangeDisplayMode(ByVal iMode As SelUIDisplayMode)
        Dim vTreeNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv
        ' Stored before the texts are rebuilt, because SetNodeDisplayText reads pDisplayMode.
        Me.pDisplayMode = iMode
        With mTree
            .BeginUpdate()
            For Each vTreeNode In .Nodes
                ' Recursive so child nodes also get the new mode.
                SetNodeDisplayText(vTreeNode, True)
            Next
            .EndUpdate()
        End With

    End Sub

    '-----------------------------------------------------------------------------------------
    'SetNodeDisplayText

    'This method sets the node display text and then calls itself for the child nodes
    '-----------------------------------------------------------------------------------------
    Private Sub SetNodeDisplayText(ByVal iNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv, _
                                   ByVal iRecursive As Boolean)
        Dim vTreeNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv
        Dim vSelItem As ISelUISelectionItem

        ' Every node's Tag must be a non-null ISelUISelectionItem.
        vSelItem = CType(iNode.Tag, ISelUISelectionItem)
        Dim vString As String = vSelItem.Text
        ' An empty text falls back to the quoted key: Key K1 with no text shows 'K1' in place
        ' of the name.
        If vString Is Nothing OrElse vString = String.Empty Then
            vString = "'" & vSelItem.Key & "'"
        End If

        ' Without a key, the upper-cased text stands in for it: text Sales gives the key part
        ' SALES.
        If (vSelItem.Key Is Nothing) OrElse (vSelItem.Key = String.Empty) Then
            iNode.Text = SelUIGlobal.DisplayText(vString.ToUpper, vString, Me.pDisplayMode, False)
        Else
            iNode.Text = SelUIGlobal.DisplayText(vSelItem.Key, vString, Me.pDisplayMode, False)
        End If

        'if childnodes present and Recursive is true
        If iNode.HasChildren And iRecursive Then
            For Each vTreeNode In iNode.Nodes
                SetNodeDisplayText(vTreeNode, iRecursive)
            Next
        End If
    End Sub

    '------------------------------------------------------------------------------------------
    'GetSelectionItemNodes
    'Add the nodes whch have tags present in the selected items to the collection
    '------------------------------------------------------------------------------------------
    Private Sub GetSelectionItemNodes(ByVal iItems As SelUISelection, _
                                      ByVal iTreeNodes As Syncfusion.Windows.Forms.Tools.TreeNodeAdvCollection, _
                                      ByVal iItemNodes As Syncfusion.Windows.Forms.Tools.TreeNodeAdvCollection)
        Dim vTreeNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv
        ' A null or empty iItems adds nothing. Only the given level is searched; child nodes
        ' are not visited.
        If Not iItems Is Nothing AndAlso iItems.Count <> 0 Then

            For Each vTreeNode In iTreeNodes

                'if tag is present in selected items
                If Me.HasItemTag(vTreeNode, iItems) Then
                    iItemNodes.Add(vTreeNode)
                End If
            Next
        End If
    End Sub

    '-----------------------------------------------------------------------------------------
    'HasItemTag
    ' Check the items present in the selected items collection, if this tag is present 
    ' return true
    '-----------------------------------------------------------------------------------------
    Private Function HasItemTag(ByVal iNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv, _
                                ByVal iItems As SelUISelection) As Boolean
        Dim vSelection As ISelUISelectionItem
        If iItems Is Nothing OrElse iItems.Count = 0 Then
            Return False
        Else
            For Each vSelection In iItems
                'compare object references
                If vSelection Is iNode.Tag Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

#End Region

#Region " Constructors / Destructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'initialize treeview
        Init()
    End Sub

#End Region

#Region " Drag Drop "

    'This event is called whenever a drop occurs. The code handles drop from other
    'treeviews through a different event handler. This event handler is thus for drop of 
    'items from within the same treeview
    Private Sub mTree_DragDrop(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles mTree.DragDrop

        'One or more nodes are moved
        If iEvents.Data.GetDataPresent("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]", False) Then
            Dim vSourceNodes As Array
            Dim vSourceNode, vDestinationNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv
            Dim vSourceIndex, vDestinationIndex As Integer
            Dim vNoOfPositions As Integer = 0
            Dim vMove As SelUIItemMove = SelUIItemMove.Up

            'get the dragged sources
            vSourceNodes = CType(iEvents.Data.GetData("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]"), Array)

            'Drag-drop permitted for level 0 children only that too within the same treecontrol -> get the first items
            If Not vSourceNodes Is Nothing AndAlso vSourceNodes.Length > 0 Then

                'we ever use the first item - if some more items are packed inside an array we ignore them because multi drag&drop is not active
                vSourceNode = CType(vSourceNodes.GetValue(0), Syncfusion.Windows.Forms.Tools.TreeNodeAdv)
                ' A node from another tree is reported as a drop, not a reorder, and the
                ' selection is left as it is.
                If Not vSourceNode Is Nothing AndAlso vSourceNode.TreeView IsNot mTree Then
                    'A user drag-drop an item between two treeviews
                    RaiseEvent ItemsDragDropped()
                Else

                    'get the destination node and the drop location
                    vDestinationNode = pThtHighlightTracker.HighlightNode
                    ' Read before ClearHighlightNode so the drop uses the node and position
                    ' the user saw.
                    Dim vDropLocation As Syncfusion.Windows.Forms.Tools.TreeViewDropPositions = pThtHighlightTracker.DropPosition

                    'Dragdrop is in the same tree view
                    pThtHighlightTracker.ClearHighlightNode()

                    ' Cleared so the allowed-position query no longer excludes this node once
                    ' the drop is handled.
                    pCurrentSourceNode = Nothing

                    ' Only BelowNode drops reorder, which is the only position
                    ' TreeDragDrop_QueryAllowedPositionsForNode allows. A missing target or
                    ' source node ends the drop with no event.
                    If (Not vDestinationNode Is Nothing) AndAlso (Not vSourceNode Is Nothing) AndAlso vDropLocation = Syncfusion.Windows.Forms.Tools.TreeViewDropPositions.BelowNode Then
                        'first change the order of the selection items

                        'Then Select the dropped node
                        'treenodes have the same tag as selitem -> same order changes are done to treenodes as well

                        vDestinationIndex = mTree.Nodes.IndexOf(vDestinationNode)
                        vSourceIndex = mTree.Nodes.IndexOf(vSourceNode)

                        ' vDestinationIndex holds the index of the node dropped below, and
                        ' vSourceIndex that of the dragged node. Dragged at 1 and dropped
                        ' below 4 gives Down by 4-1 = 3. Dragged at 4 and dropped below 1
                        ' gives Up by 4-1-1 = 2, so a drop below the node just before leaves
                        ' the count at 0, as do equal indexes.
                        If vDestinationIndex > vSourceIndex Then
                            vNoOfPositions = vDestinationIndex - vSourceIndex
                            vMove = SelUIItemMove.Down
                        End If

                        If vSourceIndex > vDestinationIndex Then
                            vNoOfPositions = vSourceIndex - vDestinationIndex
                            vMove = SelUIItemMove.Up
                            vNoOfPositions -= 1
                        End If

                        ' A count of 0 raises no event. No tree node is moved here; only
                        ' direction and count are reported, so the order shown changes only if
                        ' a listener reorders the items and redisplays them.
                        If vNoOfPositions > 0 Then
                            RaiseEvent ItemsRearranged(vMove, vNoOfPositions)
                        End If

                        mTree.SelectedNode = vSourceNode
                    End If
                End If
            End If
        Else
            ' Data without the TreeNodeAdv array format is also reported as a drop.
            RaiseEvent ItemsDragDropped()
        End If

        ' Runs on every path so no highlight stays drawn after a drop.
        pThtHighlightTracker.ClearHighlightNode()
    End Sub

    ''' <summary>
    ''' Any drag entering the tree starts as Move; mTree_DragOver then narrows it.
    ''' </summary>
    Private Sub mTree_DragEnter(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles mTree.DragEnter
        iEvents.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Only Move is offered, matching the effect set in DragEnter and DragOver.
    ''' </summary>
    Private Sub mTree_ItemDrag(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.ItemDragEventArgs) Handles mTree.ItemDrag
        'start the drag operation
        Me.DoDragDrop(iEvents.Item, Windows.Forms.DragDropEffects.Move)
    End Sub

    Private Sub mTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTree.DoubleClick
        RaiseEvent SelectedItemsDoubleClicked()
    End Sub

    '----------------------------------------------------------------------------------------------------
    'mTree_KeyDown 
    'for back space, Delete handle here
    'rest handled in events of base class
    '----------------------------------------------------------------------------------------------------
    Private Sub mTree_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles mTree.KeyDown
        ' Delete, and Left with Alt, Ctrl or Shift, raise the same event as a double-click, so
        ' the dialog treats them alike. These keys and Ctrl+A are not passed on to OnKeyDown.
        If (iEvents.KeyCode = Keys.Left AndAlso (iEvents.Alt = True OrElse iEvents.Control = True OrElse iEvents.Shift = True)) OrElse (iEvents.KeyCode = Keys.Delete) Then
            RaiseEvent SelectedItemsDoubleClicked()
        ElseIf Control.ModifierKeys = Keys.Control AndAlso iEvents.KeyCode = Keys.A Then
            ' Control.ModifierKeys must be Ctrl alone; Ctrl+Shift+A falls through to
            ' OnKeyDown.
            mTree.SelectAllNodes()
        Else
            ' Other keys are raised as this control's own KeyDown, so handlers on the user
            ' control see them.
            Me.OnKeyDown(iEvents)
        End If
    End Sub

    Private Sub mTree_DragOver(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles mTree.DragOver
        Dim vOk As Boolean = True
        Dim vToNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = Nothing
        Dim vSender As Syncfusion.Windows.Forms.Tools.TreeViewAdv = CType(iSender, Syncfusion.Windows.Forms.Tools.TreeViewAdv)
        Dim vSourceNodes As Array = CType(iEvents.Data.GetData("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]"), Array)
        ' DragEventArgs gives screen coordinates; hit testing and the highlight need client
        ' coordinates.
        Dim vStartPosition As System.Drawing.Point = vSender.PointToClient(New System.Drawing.Point(iEvents.X, iEvents.Y))
        ' Reset on every drag-over and set again only while the dragged node belongs to this
        ' tree.
        pCurrentSourceNode = Nothing

        If Not vSourceNodes Is Nothing AndAlso vSourceNodes.Length > 0 Then
            'get the node where this mouse is placed
            vToNode = vSender.GetNodeAtPoint(vStartPosition)
            Dim vSourceNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = CType(vSourceNodes.GetValue(0), Syncfusion.Windows.Forms.Tools.TreeNodeAdv)
            If vSourceNode.TreeView Is mTree Then
                pCurrentSourceNode = vSourceNode
                vOk = CanDrop(vSourceNode, vToNode)
            End If
        End If

        ' Nodes from other trees and data in other formats are always accepted as Move; only
        ' drags within this tree are checked by CanDrop.
        If vOk Then
            iEvents.Effect = DragDropEffects.Move
        Else
            iEvents.Effect = DragDropEffects.None
        End If
        pThtHighlightTracker.SetHighlightNode(vToNode, vStartPosition)
    End Sub

    '-----------------------------------------------------------------------------------------
    'CanDrop
    'the target is allowed if it's:
    '- not empty
    '- not the sourcenode's parent
    '- not a sourcenode
    '-----------------------------------------------------------------------------------------
    Private Function CanDrop(ByVal iSourceNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv, _
            ByVal iDestinationNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv) As Boolean
        ' A missing source node (a drag from another tree or program) allows no drop here.
        If (iSourceNode Is Nothing OrElse iDestinationNode Is Nothing OrElse iDestinationNode Is iSourceNode.Parent OrElse _
            iDestinationNode Is iSourceNode) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub mTree_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTree.DragLeave
        pThtHighlightTracker.ClearHighlightNode()
    End Sub

    Private Sub TreeDragDrop_QueryAllowedPositionsForNode(ByVal iSender As Object, _
            ByVal iEvents As Syncfusion.Windows.Forms.Tools.QueryAllowedPositionsEventArgs)

        If Not iEvents.HighlightNode Is Nothing Then
            If Not iEvents.HighlightNode Is pCurrentSourceNode Then
                ' Only dropping below another node is offered; on the node being dragged no
                ' position is allowed.
                iEvents.AllowedPositions = Syncfusion.Windows.Forms.Tools.TreeViewDropPositions.BelowNode
            Else
                iEvents.AllowedPositions = Nothing
            End If
        End If

        'Set for dropping after the lastnode as this is a non-editable field
        pThtHighlightTracker.EdgeSensitivityAtBottom = 0

        ' The highlight shows only for a target CanDrop accepts and only at the BelowNode
        ' position.
        iEvents.ShowSelectionHighlight = CanDrop(pCurrentSourceNode, iEvents.HighlightNode) And iEvents.NewDropPosition = Syncfusion.Windows.Forms.Tools.TreeViewDropPositions.BelowNode
    End Sub

#End Region

#Region " Mouse "

    '----------------------------------------------------------------------------------------
    'select the clicked node if it is not already selected
    '----------------------------------------------------------------------------------------
    Private Sub mTree_MouseDown(ByVal sender As Object, ByVal iEvents As System.Windows.Forms.MouseEventArgs) Handles mTree.MouseDown
        Dim vNode As Syncfusion.Windows.Forms.Tools.TreeNodeAdv = Nothing
        vNode = mTree.GetNodeAtPoint(iEvents.X, iEvents.Y)
        ' A plain click on an unselected node replaces the selection first, so a drag started
        ' from it carries that node. A click on a node that is already selected keeps the
        ' multi-selection for dragging. A combination such as Ctrl+Shift equals none of the
        ' single modifiers and counts as plain.
        If Control.ModifierKeys <> Keys.Alt AndAlso Control.ModifierKeys <> Keys.Shift AndAlso Control.ModifierKeys <> Keys.Control Then
            If Not vNode Is Nothing AndAlso Not mTree.SelectedNodes Is Nothing AndAlso Not mTree.SelectedNodes.Contains(vNode) Then
                mTree.SelectedNodes.Clear()
                mTree.SelectedNode = vNode
                RaiseEvent SelectedItemsChanged()
            End If
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------
    'mTree_VerticalScroll
    '----------------------------------------------------------------------------------------------------
    Private Sub mTree_VerticalScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles mTree.VerticalScroll
        ' Scrolling gives the tree focus, so the keys handled in mTree_KeyDown reach it
        ' afterwards.
        mTree.Focus()
    End Sub

#End Region

End Class
