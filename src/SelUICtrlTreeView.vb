Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
Imports com.sap.bi.et.common
Imports com.sap.bi.et.selector.api

Friend Class SelUICtrlTreeView
    Inherits System.Windows.Forms.UserControl

#Region "members"

    Private mAllTreeNodes As Hashtable
    Private mDummyNode As SelUITreeNode
    Private mAllowMultiSelection As Boolean = False
    Private mDisplayMode As SelUIDisplayMode
    Private mAutoSelectChildren As Boolean = False

#End Region

#Region "events"

    Public Event NodeExpandedWithoutChildren(ByVal pNode As SelUITreeNode)
    Public Event SelectedNodesChanged()
    Public Event NodeDoubleClicked()
    Public Event ItemsDragDropped()
    Public Event NodesMovedToRight()

    Private Delegate Sub delTreeUpdate()

#End Region

#Region "properties"
    Public Property AllowMultiSelection() As Boolean
        Get
            Return Me.mAllowMultiSelection
        End Get
        Set(ByVal value As Boolean)
            ChangeAllowMultipleSelection(value)
        End Set
    End Property

    Public Property AutoSelectChildren() As Boolean
        Get
            Return Me.mAutoSelectChildren
        End Get
        Set(ByVal value As Boolean)
            mAutoSelectChildren = value
        End Set
    End Property

    ''' <summary>
    ''' A new collection is built on each call and holds only real values, never placeholders.
    ''' </summary>
    Public ReadOnly Property SelectedNodes() As SelUITreeNodes
        Get
            Dim selNodes As New SelUITreeNodes
            For Each selNode As TreeNodeAdv In mValueTree.SelectedNodes
                If IsDummyNode(selNode) = False Then
                    selNodes.Add(CType(selNode.Tag, SelUITreeNode))
                End If
            Next selNode
            Return selNodes
        End Get
    End Property
#End Region

#Region "public methods"

    Public Sub Clear()
        With mValueTree
            .BeginUpdate()
            .Nodes.Clear()
            .EndUpdate()
        End With
        mAllTreeNodes.Clear()
    End Sub

    Public Sub DisplayNodes(ByVal pNodes As SelUITreeNodes, _
                            Optional ByVal pAppendNodes As Boolean = False, _
                            Optional ByVal pParentNodeId As String = "")
        DisplayDefault()

        ' Empty input in append mode means an expanded node has no children; otherwise the whole
        ' tree shows the no-values node.
        If pNodes Is Nothing OrElse pNodes.Count < 1 Then
            If pAppendNodes Then
                CorrectCorruptedFavorite(pParentNodeId)
            Else
                DisplayNoValuesNode()
            End If
        Else
            Me.mValueTree.BeginUpdate()

            ' Tree nodes and the ID map are always cleared together so lookups never return
            ' removed nodes.
            If Not pAppendNodes Then
                Me.mValueTree.Nodes.Clear()
                Me.mAllTreeNodes.Clear()
            End If

            For Each lNode As SelUITreeNode In pNodes
                Me.AddNode(lNode)
            Next lNode
            Me.mValueTree.EndUpdate()
        End If
    End Sub

    Public Sub DisplayLoadingNode()
        'Beim Display loading node keine ToolbarButtons aktivieren, da sonst flackern der Toolbuttons (Commands enabled/disabled) während man gerade Nodes einlegt!
        DisplayBusy()
        ' Invoke runs this method again on the UI thread and waits for it to finish.
        If Me.mValueTree.InvokeRequired Then
            Dim invokefunction As New delTreeUpdate(AddressOf DisplayLoadingNode)
            Me.Invoke(invokefunction, New Object() {})
            Return
        End If
        Dim loadingNode As TreeNodeAdv

        Me.mValueTree.BeginUpdate()
        Me.mValueTree.Nodes.Clear()
        Me.mAllTreeNodes.Clear()

        'create a top level node which indicates that loading is going on
        loadingNode = New TreeNodeAdv(SELTexts.LoadingValues)
        Me.mValueTree.SetNodeImageIndex(loadingNode, 99)
        ' The shared tag keeps this node out of SelectedNodes.
        loadingNode.Tag = mDummyNode
        Me.mValueTree.Nodes.Add(loadingNode)
        Me.mValueTree.EndUpdate()
    End Sub

    Public Sub DisplayNoValuesNode()
        Me.mValueTree.BeginUpdate()
        Me.mValueTree.Nodes.Clear()
        Me.mAllTreeNodes.Clear()

        'create a top level node which indicates that there are no values
        Dim node As TreeNodeAdv
        node = New TreeNodeAdv(SELTexts.NoValues)
        Me.mValueTree.SetNodeImageIndex(node, -1)
        node.Tag = mDummyNode
        Me.mValueTree.Nodes.Add(node)
        Me.mValueTree.EndUpdate()

        DisplayDefault()
    End Sub

    Public Sub ChangeDisplayMode(ByVal pMode As SelUIDisplayMode)
        Me.mDisplayMode = pMode
        With Me.mValueTree
            .BeginUpdate()
            ' Only top-level nodes are walked here; the recursive flag reaches the rest of the
            ' tree.
            For Each node As TreeNodeAdv In .Nodes
                SetNodeDisplayText(node, True)
            Next node
            .EndUpdate()
        End With
    End Sub

    Public Sub ExpandNode(ByVal pNode As SelUITreeNode)
        If pNode IsNot Nothing Then
            Dim treenode As TreeNodeAdv
            treenode = (CType(mAllTreeNodes(pNode.NodeID), TreeNodeAdv))
            ' Unknown IDs are ignored. Expanding raises AfterExpand, which requests children when
            ' only the placeholder is present.
            If treenode IsNot Nothing Then
                treenode.Expand()
            End If
        End If
    End Sub

#End Region

#Region "private methods"

    ''' <summary>
    ''' mDummyNode and the map must exist before DisplayLoadingNode, which clears the map and tags
    ''' with mDummyNode.
    ''' </summary>
    Private Sub Init()
        mDummyNode = New SelUITreeNode
        mValueTree.ImageList = BExSharedImageList.SmallImageList

        mValueTree.ShowPlusMinus = True

        mAllTreeNodes = New Hashtable
        ' This overrides the designer's multi-select setting, so the control starts in single
        ' selection.
        Me.ChangeAllowMultipleSelection(False)
        Me.DisplayLoadingNode()
    End Sub

    Private Sub ChangeAllowMultipleSelection(ByVal pAllow As Boolean)
        If pAllow Then
            mValueTree.SelectionMode = Syncfusion.Windows.Forms.Tools.TreeSelectionMode.MultiSelectSameParent
        Else
            mValueTree.SelectionMode = Syncfusion.Windows.Forms.Tools.TreeSelectionMode.Single
        End If

        mAllowMultiSelection = pAllow
    End Sub

    ''' <summary>
    ''' An empty child result removes the parent's placeholder, so the node shows no children and a
    ''' later expansion no longer requests a load. Unknown or empty IDs do nothing.
    ''' </summary>
    Private Sub CorrectCorruptedFavorite(ByVal iParentNodeId As String)
        If Not (iParentNodeId Is Nothing) AndAlso iParentNodeId <> String.Empty AndAlso mAllTreeNodes.ContainsKey(iParentNodeId) Then
            Dim parentNode As TreeNodeAdv = CType(mAllTreeNodes(iParentNodeId), TreeNodeAdv)
            Me.mValueTree.BeginUpdate()
            parentNode.Nodes.Clear()
            Me.mValueTree.EndUpdate()
        End If
    End Sub

    Private Sub AddNode(ByVal pNode As SelUITreeNode)
        ' Duplicate NodeIDs are ignored, so re-sending nodes in append mode adds nothing twice.
        If Not mAllTreeNodes.ContainsKey(pNode.NodeID) Then
            'If node was not already added
            Dim treenode As New TreeNodeAdv(SelUIGlobal.DisplayText(pNode.Value.Key, pNode.Value.Text, mDisplayMode, False))
            treenode.Tag = pNode
            mValueTree.SetNodeImageIndex(treenode, pNode.ImageIndex)
            'create a dummynode child for leafes to display that they have children
            If pNode.IsLeaf = False Then
                Me.AddDummyChild(treenode)
            End If

            ' Parents must be added before their children: a node whose ParentID is not yet known
            ' is placed at top level and is not moved later.
            If Me.mAllTreeNodes.ContainsKey(pNode.ParentID) Then
                'if the parent is already there add the child to the parent
                Dim parentNode As TreeNodeAdv = CType(Me.mAllTreeNodes(pNode.ParentID), TreeNodeAdv)
                Me.AddNodeToParent(treenode, parentNode)
            Else
                'else add the node to the treeview
                Me.mValueTree.Nodes.Add(treenode)
            End If
            ' The map is filled only after placement, so a node cannot find itself as its own
            ' parent.
            Me.mAllTreeNodes.Add(pNode.NodeID, treenode)
        End If
    End Sub

    ''' <summary>
    ''' The placeholder is removed only on the first real child; later calls find none and just
    ''' append.
    ''' </summary>
    Private Sub AddNodeToParent(ByVal pTreeNode As TreeNodeAdv, ByVal pParent As TreeNodeAdv)
        'First remove dummy child if parent has dummy child
        Dim dummychild As TreeNodeAdv = GetDummyChild(pParent)
        If Not dummychild Is Nothing Then
            pParent.Nodes.Remove(dummychild)
        End If

        pParent.Nodes.Add(pTreeNode)

        ' This keeps AutoSelectChildren in effect for children loaded after their parent was
        ' selected.
        If mAutoSelectChildren AndAlso pParent.IsSelected Then
            mValueTree.SelectedNodes.Add(pTreeNode)
        End If
    End Sub

    Private Function GetDummyChild(ByVal pParent As TreeNodeAdv) As TreeNodeAdv
        For Each treenode As TreeNodeAdv In pParent.Nodes
            If Me.IsDummyNode(treenode) Then
                Return treenode
            End If
        Next treenode

        Return Nothing
    End Function

    Private Function HasDummyChild(ByVal pParent As TreeNodeAdv) As Boolean
        Return Not Me.GetDummyChild(pParent) Is Nothing
    End Function

    Private Sub AddDummyChild(ByVal pParent As TreeNodeAdv)
        Dim dummychild As TreeNodeAdv
        dummychild = New TreeNodeAdv(SELTexts.LoadingValues)
        Me.mValueTree.SetNodeImageIndex(dummychild, 99)
        dummychild.Tag = mDummyNode
        pParent.Nodes.Add(dummychild)
    End Sub

    ''' <summary>
    ''' Any node with Level below 1 counts as a placeholder, as do the loading and no-values nodes,
    ''' which are all tagged with the shared mDummyNode instance.
    ''' </summary>
    Private Function IsDummyNode(ByVal pTreeNode As TreeNodeAdv) As Boolean
        If Me.IsRootNode(pTreeNode.Level) Then
            'called first time, root node is TreeNodeAdv that have no value
            Return True
        Else
            Return pTreeNode.Tag Is mDummyNode
        End If
    End Function

    Private Sub SetNodeDisplayText(ByVal pNode As TreeNodeAdv, ByVal pRecursive As Boolean)
        ' Placeholders (loading, no values) keep their own text.
        If pNode.Tag Is mDummyNode Then Exit Sub
        Dim selnode As SelUITreeNode = CType(pNode.Tag, SelUITreeNode)
        pNode.Text = SelUIGlobal.DisplayText(selnode.Value.Key, selnode.Value.Text, Me.mDisplayMode, False)

        ' Null display text is replaced with an empty string.
        If pNode.Text Is Nothing Then
            pNode.Text = String.Empty
        End If

        If pNode.HasChildren And pRecursive Then
            Dim childnode As TreeNodeAdv
            For Each childnode In pNode.Nodes
                Me.SetNodeDisplayText(childnode, pRecursive)
            Next childnode
        End If

    End Sub

    Private Sub DisplayBusy()

    End Sub

    Private Sub DisplayDefault()
    End Sub

    Private Function IsRootNode(ByVal pLevel As Integer) As Boolean
        Return pLevel < 1
    End Function

#End Region

#Region "construction"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Init()
    End Sub

#End Region

#Region "eventHandling"
    Private Sub mValueTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mValueTree.DoubleClick
        If Not mValueTree.SelectedNode Is Nothing Then
            ' Nodes with Level below 1 never raise a double-click.
            If Not IsRootNode(mValueTree.SelectedNode.Level) Then
                'Only enter and double click if there is a node selected (false when tree is empty or a root node is selected)
                RaiseEvent NodeDoubleClicked()
            End If
        End If
    End Sub

    Private Sub mValueTree_KeyDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.KeyEventArgs) Handles mValueTree.KeyDown
        ' A plain Right key is left to the tree; only Right with Alt, Ctrl or Shift moves nodes.
        If iEvents.KeyCode = System.Windows.Forms.Keys.Right Then
            If iEvents.Alt OrElse iEvents.Control OrElse iEvents.Shift Then
                'Don't trigger action if user presses cursor right key without any other key
                RaiseEvent NodesMovedToRight()
            End If
        End If
    End Sub

    Private Sub mValueTree_AfterExpand(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Tools.TreeViewAdvNodeEventArgs) Handles mValueTree.AfterExpand
        If HasDummyChild(e.Node) = True Then
            RaiseEvent NodeExpandedWithoutChildren(CType(e.Node.Tag, SelUITreeNode))
        End If
    End Sub

    Private Sub mValueTree_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles mValueTree.AfterSelect
        'Auswahl auf Kinder mit dem Flag MultipleSelection auf true übertragen
        Dim parentNodes As New TreeNodeAdvCollection
        If Me.mAutoSelectChildren Then
            mValueTree.BeginUpdate()
            'Do not select child nodes if multiple selection of children is allowed, only if node has no children
            'But we have to do this within a second loop, because AutoSelectChildren calls selectedNodes.Add
            'This means that child node would be added before we stop walking through the collection of selectedNodes. As result we get a crash.
            For Each selNode As TreeNodeAdv In mValueTree.SelectedNodes
                ' Nodes whose children are still the loading placeholder are skipped here;
                ' AddNodeToParent selects their children when they arrive.
                If selNode.HasChildren And Not HasDummyChild(selNode) And Not IsRootNode(selNode.Level) Then
                    parentNodes.Add(selNode)
                End If
            Next selNode
            For Each parentNode As TreeNodeAdv In parentNodes
                For Each childNode As TreeNodeAdv In parentNode.Nodes
                    If Not mValueTree.SelectedNodes.Contains(childNode) Then
                        mValueTree.SelectedNodes.Add(childNode)
                    End If
                Next childNode
            Next parentNode
            mValueTree.EndUpdate()
        End If
        RaiseEvent SelectedNodesChanged()
    End Sub

    Private Sub mValueTree_ItemDrag(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.ItemDragEventArgs) Handles mValueTree.ItemDrag
        Me.DoDragDrop(iEvents.Item, DragDropEffects.Move)
    End Sub

    Private Sub mValueTree_DragDrop(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles mValueTree.DragDrop
        If iEvents.Data.GetDataPresent("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]", False) = True Then
            'result is Syncfusion.Windows.Forms.Tools.TreeNodeAdv[] but we've to ask for Syncfusion.Windows.Forms.Tools.TreeNodeAdv for .net intern
            Dim treeNodes As Array = CType(iEvents.Data.GetData("Syncfusion.Windows.Forms.Tools.TreeNodeAdv[]"), Array)
            ' Only the first dragged node is checked to find the source tree.
            If Not (treeNodes Is Nothing) AndAlso treeNodes.Length > 0 Then
                Dim treenode As TreeNodeAdv = CType(treeNodes.GetValue(0), Syncfusion.Windows.Forms.Tools.TreeNodeAdv)
                ' Drops from this same tree are ignored.
                If Not treenode Is Nothing AndAlso Not treenode.TreeView Is Me.mValueTree Then
                    'Only trigger action if item was not taken from => from avail tree to condition tree
                    RaiseEvent ItemsDragDropped()
                End If
            End If
        Else
            ' Data in any other format always counts as a drop.
            RaiseEvent ItemsDragDropped()
        End If
    End Sub

    Private Sub mValueTree_DragEnter(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.DragEventArgs) Handles mValueTree.DragEnter
        ' Every drag is accepted as a move; filtering happens in DragDrop.
        iEvents.Effect = DragDropEffects.Move
    End Sub

    Private Sub mValueTree_MouseDown(ByVal iSender As Object, ByVal iEvents As System.Windows.Forms.MouseEventArgs) Handles mValueTree.MouseDown
        Dim togglenode As TreeNodeAdv = Nothing
        togglenode = mValueTree.GetNodeAtPoint(iEvents.X, iEvents.Y)
        ' A plain click on an unselected node replaces the selection with that node alone. A click
        ' on an already selected node keeps a multi-selection, so dragging it moves all selected
        ' nodes.
        If Control.ModifierKeys <> Keys.Alt AndAlso _
           Control.ModifierKeys <> Keys.Shift AndAlso _
           Control.ModifierKeys <> Keys.Control AndAlso _
           Not togglenode Is Nothing AndAlso _
           Not mValueTree.SelectedNodes Is Nothing AndAlso _
           Not mValueTree.SelectedNodes.Contains(togglenode) Then
            'if no altkey, ctrlkey or shiftkey is pressed.
            'Then don't select a child if whole node is selected.
            'Now the selection of a node with children is depending only of the Checked boolean property.
            mValueTree.SelectedNodes.Clear()
            mValueTree.SelectedNode = togglenode
            RaiseEvent SelectedNodesChanged()
        End If
    End Sub

    Private Sub mValueTree_VerticalScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles mValueTree.VerticalScroll
        'ScrollControl.Focus() is overriden and sometimes get called, then the control is checked against null.
        'And a system sound "Critical Stop" is played.
        'Therefore Focus von ScrollControl nicht aufrufen sondern den Fokus nach dem scrollen wieder auf den Tree selber setzen.
        'to avoid the sound
        Me.mValueTree.Focus()
    End Sub
#End Region

End Class
