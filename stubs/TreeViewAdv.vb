Option Explicit On
Option Strict On

' Stand-in for the outside tree control family that the selector's trees use: TreeViewAdv and
' its nodes, node collections, selection collection, event arguments, style info, drag highlight
' tracker and accessibility object. Written from what the callers in src need (SelUICtrlTree,
' SelUICtrlTreeView, SelUICtrlSelectionView); a self-drawn multi-selection tree on
' System.Windows.Forms.Control.

Imports System.ComponentModel

Namespace Syncfusion.Windows.Forms.Tools

#Region "Enumerations"

    ''' <summary>
    ''' How the mouse and the keyboard may extend the selection: one node, nodes of one level, or
    ''' nodes of one parent.
    ''' </summary>
    Public Enum TreeSelectionMode
        [Single] = 0
        MultiSelectSameLevel = 1
        MultiSelectSameParent = 2
    End Enum

    ''' <summary>
    ''' Where a dragged node would land relative to the highlighted node. None is 0, so that
    ''' assigning Nothing allows no position.
    ''' </summary>
    <Flags()> _
    Public Enum TreeViewDropPositions
        None = 0
        AboveNode = 1
        BelowNode = 2
        OnNode = 4
    End Enum

#End Region

#Region "Styles"

    ''' <summary>
    ''' The image indexes of one node: open when expanded, closed when collapsed and
    ''' no-children for a leaf. -1 shows no image. A node's NodeStyle is live: a change repaints
    ''' the node's tree.
    ''' </summary>
    Public Class TreeNodeAdvStyleInfo

        Private ReadOnly mOwner As TreeNodeAdv
        Private mOpenImgIndex As Integer = -1
        Private mClosedImgIndex As Integer = -1
        Private mNoChildrenImgIndex As Integer = -1
        Private mEnsureDefaultOptionedChild As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(ByVal pOwner As TreeNodeAdv)
            MyBase.New()
            mOwner = pOwner
        End Sub

        Public Property EnsureDefaultOptionedChild() As Boolean
            Get
                Return mEnsureDefaultOptionedChild
            End Get
            Set(ByVal value As Boolean)
                mEnsureDefaultOptionedChild = value
            End Set
        End Property

        Public Property OpenImgIndex() As Integer
            Get
                Return mOpenImgIndex
            End Get
            Set(ByVal value As Integer)
                mOpenImgIndex = value
                OnStyleChanged()
            End Set
        End Property

        Public Property ClosedImgIndex() As Integer
            Get
                Return mClosedImgIndex
            End Get
            Set(ByVal value As Integer)
                mClosedImgIndex = value
                OnStyleChanged()
            End Set
        End Property

        Public Property NoChildrenImgIndex() As Integer
            Get
                Return mNoChildrenImgIndex
            End Get
            Set(ByVal value As Integer)
                mNoChildrenImgIndex = value
                OnStyleChanged()
            End Set
        End Property

        Private Sub OnStyleChanged()
            If mOwner IsNot Nothing Then
                mOwner.OnNodeChanged(False)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A named base style, as the designers hand it to BaseStylePairs.
    ''' </summary>
    Public Class StyleNamePair

        Private ReadOnly mName As String
        Private ReadOnly mStyle As TreeNodeAdvStyleInfo

        Public Sub New(ByVal pName As String, ByVal pStyle As TreeNodeAdvStyleInfo)
            MyBase.New()
            mName = pName
            mStyle = pStyle
        End Sub

    End Class

#End Region

#Region "Nodes"

    ''' <summary>
    ''' One node of a TreeViewAdv. The tree's invisible Root has Level 0 and no Parent; the top
    ''' nodes have Level 1 and Root as Parent.
    ''' </summary>
    Public Class TreeNodeAdv

        Private mText As String = String.Empty
        Private mTag As Object
        Private mParent As TreeNodeAdv
        Private mExpanded As Boolean
        Private ReadOnly mNodes As TreeNodeAdvCollection
        Private ReadOnly mNodeStyle As TreeNodeAdvStyleInfo
        ''' <summary>Set on the Root node only.</summary>
        Private ReadOnly mRootOf As TreeViewAdv
        ''' <summary>Width of the text as last measured, and the font generation it was measured with.</summary>
        Friend mTextWidth As Integer
        Friend mTextWidthGeneration As Integer = -1

        Public Sub New()
            MyBase.New()
            mNodes = New TreeNodeAdvCollection(Me)
            mNodeStyle = New TreeNodeAdvStyleInfo(Me)
        End Sub

        Public Sub New(ByVal pText As String)
            Me.New()
            mText = pText
        End Sub

        Friend Sub New(ByVal pRootOf As TreeViewAdv)
            Me.New()
            mRootOf = pRootOf
            mExpanded = True
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Nothing may be assigned and is read back as Nothing; it is drawn as an empty text.
        ''' </summary>
        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                mTextWidthGeneration = -1
                OnNodeChanged(True)
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return mTag
            End Get
            Set(ByVal value As Object)
                mTag = value
            End Set
        End Property

        Public ReadOnly Property Nodes() As TreeNodeAdvCollection
            Get
                Return mNodes
            End Get
        End Property

        ''' <summary>
        ''' Root for a top node, Nothing for Root itself and for a node in no tree.
        ''' </summary>
        Public ReadOnly Property Parent() As TreeNodeAdv
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' 0 for Root, 1 for a top node, one more for each level below.
        ''' </summary>
        Public ReadOnly Property Level() As Integer
            Get
                If IsRoot Then
                    Return 0
                ElseIf mParent Is Nothing Then
                    Return 1
                Else
                    Return mParent.Level + 1
                End If
            End Get
        End Property

        Public ReadOnly Property Expanded() As Boolean
            Get
                Return mExpanded
            End Get
        End Property

        Public ReadOnly Property HasChildren() As Boolean
            Get
                Return mNodes.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' True while the node is in its tree's SelectedNodes.
        ''' </summary>
        Public ReadOnly Property IsSelected() As Boolean
            Get
                Dim lTree As TreeViewAdv = TreeView
                Return lTree IsNot Nothing AndAlso lTree.SelectedNodes.Contains(Me)
            End Get
        End Property

        ''' <summary>
        ''' The tree the node belongs to, or Nothing while it is in none.
        ''' </summary>
        Public ReadOnly Property TreeView() As TreeViewAdv
            Get
                Dim lNode As TreeNodeAdv = Me
                While lNode.mParent IsNot Nothing
                    lNode = lNode.mParent
                End While
                Return lNode.mRootOf
            End Get
        End Property

        Public ReadOnly Property NodeStyle() As TreeNodeAdvStyleInfo
            Get
                Return mNodeStyle
            End Get
        End Property

        Friend ReadOnly Property IsRoot() As Boolean
            Get
                Return mRootOf IsNot Nothing
            End Get
        End Property

        Friend Property ParentNode() As TreeNodeAdv
            Get
                Return mParent
            End Get
            Set(ByVal value As TreeNodeAdv)
                mParent = value
            End Set
        End Property

        ''' <summary>
        ''' The image the node shows now, following its style and its expanded state.
        ''' </summary>
        Friend ReadOnly Property CurrentImageIndex() As Integer
            Get
                If Not HasChildren Then
                    Return mNodeStyle.NoChildrenImgIndex
                ElseIf mExpanded Then
                    Return mNodeStyle.OpenImgIndex
                Else
                    Return mNodeStyle.ClosedImgIndex
                End If
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Expands the node. Every call raises the tree's AfterExpand, also when the node is
        ''' already expanded, since the lazy loading of children waits for it. Root stays as it is.
        ''' </summary>
        Public Sub Expand()
            If IsRoot Then Return
            Dim lTree As TreeViewAdv = TreeView
            If lTree Is Nothing Then
                mExpanded = True
            Else
                lTree.ExpandNode(Me)
            End If
        End Sub

        Friend Sub SetExpanded(ByVal pExpanded As Boolean)
            mExpanded = pExpanded
        End Sub

        ''' <summary>
        ''' Tells the tree that the node's look (or, with pLayout, its size or place) changed.
        ''' </summary>
        Friend Sub OnNodeChanged(ByVal pLayout As Boolean)
            Dim lTree As TreeViewAdv = TreeView
            If lTree IsNot Nothing Then
                lTree.OnNodesChanged(pLayout)
            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A list of nodes, read by index or enumerated. Enumeration walks a copy, so the loop body
    ''' may change the list.
    ''' </summary>
    Public MustInherit Class TreeNodeAdvList
        Implements IEnumerable(Of TreeNodeAdv)

        Protected ReadOnly mList As New List(Of TreeNodeAdv)

        Public ReadOnly Property Count() As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pIndex As Integer) As TreeNodeAdv
            Get
                Return mList(pIndex)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of TreeNodeAdv) Implements IEnumerable(Of TreeNodeAdv).GetEnumerator
            Return DirectCast(mList.ToArray(), IEnumerable(Of TreeNodeAdv)).GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' The children of a node (owned), or a plain list of nodes that stay where they are
    ''' (free-standing, made with New).
    ''' </summary>
    Public Class TreeNodeAdvCollection
        Inherits TreeNodeAdvList

        Private ReadOnly mOwner As TreeNodeAdv

        Public Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(ByVal pOwner As TreeNodeAdv)
            MyBase.New()
            mOwner = pOwner
        End Sub

        ''' <summary>
        ''' Owned: the node becomes the last child, leaving its former parent. Free-standing: the
        ''' node is only listed.
        ''' </summary>
        Public Sub Add(ByVal pNode As TreeNodeAdv)
            If mOwner IsNot Nothing Then
                If pNode.ParentNode IsNot Nothing Then
                    pNode.ParentNode.Nodes.Remove(pNode)
                End If
                pNode.ParentNode = mOwner
            End If
            mList.Add(pNode)
            OnChanged(False)
        End Sub

        ''' <summary>
        ''' Owned: the node leaves the tree and, with its children, the tree's selection.
        ''' </summary>
        Public Sub Remove(ByVal pNode As TreeNodeAdv)
            If mList.Remove(pNode) Then
                If mOwner IsNot Nothing Then
                    pNode.ParentNode = Nothing
                End If
                OnChanged(True)
            End If
        End Sub

        Public Sub Clear()
            If mList.Count = 0 Then Return
            If mOwner IsNot Nothing Then
                For Each lNode As TreeNodeAdv In mList
                    lNode.ParentNode = Nothing
                Next
            End If
            mList.Clear()
            OnChanged(True)
        End Sub

        ''' <summary>
        ''' 0-based position, -1 when the node is not in the collection.
        ''' </summary>
        Public Function IndexOf(ByVal pNode As TreeNodeAdv) As Integer
            Return mList.IndexOf(pNode)
        End Function

        Public Function GetRange(ByVal pIndex As Integer, ByVal pCount As Integer) As TreeNodeAdv()
            Return mList.GetRange(pIndex, pCount).ToArray()
        End Function

        Private Sub OnChanged(ByVal pRemoved As Boolean)
            If mOwner Is Nothing Then Return
            Dim lTree As TreeViewAdv = mOwner.TreeView
            If lTree IsNot Nothing Then
                If pRemoved Then
                    lTree.OnNodesRemoved()
                End If
                lTree.OnNodesChanged(True)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' The selected nodes in the order they were selected. Changes made by code repaint the tree
    ''' but raise no event; ResumeEvents(True) raises AfterSelect once if the selection changed
    ''' while events were suspended.
    ''' </summary>
    Public Class SelectedNodesCollection
        Inherits TreeNodeAdvList

        Private ReadOnly mOwner As TreeViewAdv
        Private mSuspendCount As Integer
        Private mChangedWhileSuspended As Boolean

        Friend Sub New(ByVal pOwner As TreeViewAdv, ByVal pNodes As IEnumerable(Of TreeNodeAdv))
            MyBase.New()
            mOwner = pOwner
            If pNodes IsNot Nothing Then
                mList.AddRange(pNodes)
            End If
        End Sub

        ''' <summary>
        ''' Appends the node; a node already selected stays where it is.
        ''' </summary>
        Public Sub Add(ByVal pNode As TreeNodeAdv)
            If pNode Is Nothing OrElse mList.Contains(pNode) Then Return
            mList.Add(pNode)
            OnChanged()
        End Sub

        Public Sub AddRange(ByVal pNodes As IEnumerable(Of TreeNodeAdv))
            For Each lNode As TreeNodeAdv In pNodes
                Add(lNode)
            Next
        End Sub

        Public Sub Clear()
            If mList.Count = 0 Then Return
            mList.Clear()
            OnChanged()
        End Sub

        Public Function Contains(ByVal pNode As TreeNodeAdv) As Boolean
            Return mList.Contains(pNode)
        End Function

        Public Sub SuspendEvents()
            mSuspendCount += 1
        End Sub

        Public Sub ResumeEvents(ByVal pRaiseChanged As Boolean)
            If mSuspendCount > 0 Then
                mSuspendCount -= 1
            End If
            If mSuspendCount = 0 Then
                Dim lChanged As Boolean = mChangedWhileSuspended
                mChangedWhileSuspended = False
                If pRaiseChanged AndAlso lChanged AndAlso mOwner IsNot Nothing Then
                    mOwner.RaiseAfterSelect()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the whole selection without an event.
        ''' </summary>
        Friend Sub SetNodes(ByVal pNodes As IEnumerable(Of TreeNodeAdv))
            mList.Clear()
            mList.AddRange(pNodes)
            OnChanged()
        End Sub

        ''' <summary>
        ''' Drops every node that no longer belongs to the owner tree.
        ''' </summary>
        Friend Sub RemoveDetached()
            If mList.RemoveAll(Function(pNode As TreeNodeAdv) pNode.TreeView IsNot mOwner) > 0 Then
                OnChanged()
            End If
        End Sub

        Friend Function ToList() As List(Of TreeNodeAdv)
            Return New List(Of TreeNodeAdv)(mList)
        End Function

        Private Sub OnChanged()
            If mSuspendCount > 0 Then
                mChangedWhileSuspended = True
            End If
            If mOwner IsNot Nothing Then
                mOwner.Invalidate()
            End If
        End Sub

    End Class

#End Region

#Region "Event arguments"

    Public Class TreeViewAdvNodeEventArgs
        Inherits EventArgs

        Private ReadOnly mNode As TreeNodeAdv

        Friend Sub New(ByVal pNode As TreeNodeAdv)
            MyBase.New()
            mNode = pNode
        End Sub

        Public ReadOnly Property Node() As TreeNodeAdv
            Get
                Return mNode
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Raised before a selection change: SelectedNodes holds the selection to come, apart from the
    ''' tree's own SelectedNodes. Cancel keeps the selection as it was.
    ''' </summary>
    Public Class TreeViewAdvCancelableSelectionEventArgs
        Inherits CancelEventArgs

        Private ReadOnly mSelectedNodes As SelectedNodesCollection

        Friend Sub New(ByVal pSelectedNodes As SelectedNodesCollection)
            MyBase.New()
            mSelectedNodes = pSelectedNodes
        End Sub

        Public ReadOnly Property SelectedNodes() As SelectedNodesCollection
            Get
                Return mSelectedNodes
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Asks which drop positions the node under the mouse allows. NewDropPosition is the
    ''' position that the mouse point gives, narrowed to AllowedPositions: when the point's own
    ''' position is not allowed, the single allowed one (or below, then above, then on) is taken.
    ''' </summary>
    Public Class QueryAllowedPositionsEventArgs
        Inherits EventArgs

        Private ReadOnly mHighlightNode As TreeNodeAdv
        Private ReadOnly mPointPosition As TreeViewDropPositions
        Private mAllowedPositions As TreeViewDropPositions = TreeViewDropPositions.AboveNode Or TreeViewDropPositions.BelowNode Or TreeViewDropPositions.OnNode
        Private mShowSelectionHighlight As Boolean = True

        Friend Sub New(ByVal pHighlightNode As TreeNodeAdv, ByVal pPointPosition As TreeViewDropPositions)
            MyBase.New()
            mHighlightNode = pHighlightNode
            mPointPosition = pPointPosition
        End Sub

        Public ReadOnly Property HighlightNode() As TreeNodeAdv
            Get
                Return mHighlightNode
            End Get
        End Property

        Public Property AllowedPositions() As TreeViewDropPositions
            Get
                Return mAllowedPositions
            End Get
            Set(ByVal value As TreeViewDropPositions)
                mAllowedPositions = value
            End Set
        End Property

        Public Property ShowSelectionHighlight() As Boolean
            Get
                Return mShowSelectionHighlight
            End Get
            Set(ByVal value As Boolean)
                mShowSelectionHighlight = value
            End Set
        End Property

        Public ReadOnly Property NewDropPosition() As TreeViewDropPositions
            Get
                If (mAllowedPositions And mPointPosition) <> TreeViewDropPositions.None Then
                    Return mPointPosition
                End If
                For Each lPosition As TreeViewDropPositions In New TreeViewDropPositions() {TreeViewDropPositions.BelowNode, TreeViewDropPositions.AboveNode, TreeViewDropPositions.OnNode}
                    If (mAllowedPositions And lPosition) <> TreeViewDropPositions.None Then
                        Return lPosition
                    End If
                Next
                Return TreeViewDropPositions.None
            End Get
        End Property

    End Class

#End Region

#Region "Drag highlight"

    ''' <summary>
    ''' Shows where a node dragged within its own tree would be dropped: an insertion line above
    ''' or below the node under the mouse, or a frame on it. For each node the
    ''' QueryAllowedPositionsForNode event decides the allowed positions. Drags that began in
    ''' another tree or program are not tracked: they get no highlight and no query. The tracker
    ''' moves no node.
    ''' </summary>
    Public Class TreeViewAdvDragHighlightTracker

        Private ReadOnly mTree As TreeViewAdv
        Private mHighlightNode As TreeNodeAdv
        Private mDropPosition As TreeViewDropPositions = TreeViewDropPositions.None
        Private mEdgeSensitivityAtBottom As Integer

        Public Event QueryAllowedPositionsForNode(ByVal sender As Object, ByVal e As QueryAllowedPositionsEventArgs)

        Public Sub New(ByVal pTree As TreeViewAdv)
            MyBase.New()
            mTree = pTree
        End Sub

        Public ReadOnly Property HighlightNode() As TreeNodeAdv
            Get
                Return mHighlightNode
            End Get
        End Property

        Public ReadOnly Property DropPosition() As TreeViewDropPositions
            Get
                Return mDropPosition
            End Get
        End Property

        ''' <summary>
        ''' Height in pixels of the band at the bottom edge that counts as below the node.
        ''' 0 keeps the band at a quarter of the row.
        ''' </summary>
        Public Property EdgeSensitivityAtBottom() As Integer
            Get
                Return mEdgeSensitivityAtBottom
            End Get
            Set(ByVal value As Integer)
                mEdgeSensitivityAtBottom = value
            End Set
        End Property

        ''' <summary>
        ''' Highlights pNode for the mouse at pPoint (client coordinates); Nothing clears.
        ''' </summary>
        Public Sub SetHighlightNode(ByVal pNode As TreeNodeAdv, ByVal pPoint As Point)
            Dim lBounds As Rectangle
            If pNode Is Nothing OrElse Not mTree.IsDraggingOwnNodes OrElse Not mTree.GetRowBounds(pNode, lBounds) Then
                ClearHighlightNode()
                Return
            End If

            Dim lPointPosition As TreeViewDropPositions = TreeViewDropPositions.OnNode
            Dim lBand As Integer = lBounds.Height \ 4
            If pPoint.Y < lBounds.Top + lBand Then
                lPointPosition = TreeViewDropPositions.AboveNode
            ElseIf pPoint.Y >= lBounds.Bottom - Math.Max(lBand, mEdgeSensitivityAtBottom) Then
                lPointPosition = TreeViewDropPositions.BelowNode
            End If

            Dim lArgs As New QueryAllowedPositionsEventArgs(pNode, lPointPosition)
            RaiseEvent QueryAllowedPositionsForNode(Me, lArgs)

            mDropPosition = lArgs.NewDropPosition
            If mDropPosition = TreeViewDropPositions.None Then
                mHighlightNode = Nothing
            Else
                mHighlightNode = pNode
            End If
            mTree.SetDragHighlight(mHighlightNode, mDropPosition, lArgs.ShowSelectionHighlight)
        End Sub

        Public Sub ClearHighlightNode()
            mHighlightNode = Nothing
            mDropPosition = TreeViewDropPositions.None
            mTree.SetDragHighlight(Nothing, TreeViewDropPositions.None, False)
        End Sub

    End Class

#End Region

#Region "Accessibility"

    ''' <summary>
    ''' Accessible object of a TreeViewAdv. GetSelected returns the object that stands for the
    ''' tree's current item; its Name can be set, so the owner can announce the item.
    ''' </summary>
    Public Class TreeViewAdvAcessibleObject
        Inherits System.Windows.Forms.Control.ControlAccessibleObject

        Private ReadOnly mTree As TreeViewAdv
        Private ReadOnly mCurrentItem As CurrentItemAccessibleObject

        Public Sub New(ByVal pOwner As TreeViewAdv)
            MyBase.New(pOwner)
            mTree = pOwner
            mCurrentItem = New CurrentItemAccessibleObject(Me)
        End Sub

        Public Overrides ReadOnly Property Role() As AccessibleRole
            Get
                Return AccessibleRole.Outline
            End Get
        End Property

        Public Overrides Function GetSelected() As AccessibleObject
            Return mCurrentItem
        End Function

        ''' <summary>
        ''' The tree's current item, with a name that its owner sets.
        ''' </summary>
        Private Class CurrentItemAccessibleObject
            Inherits AccessibleObject

            Private ReadOnly mParent As TreeViewAdvAcessibleObject
            Private mName As String

            Public Sub New(ByVal pParent As TreeViewAdvAcessibleObject)
                MyBase.New()
                mParent = pParent
            End Sub

            Public Overrides Property Name() As String
                Get
                    If mName Is Nothing AndAlso mParent.mTree.SelectedNode IsNot Nothing Then
                        Return mParent.mTree.SelectedNode.Text
                    End If
                    Return mName
                End Get
                Set(ByVal value As String)
                    mName = value
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.OutlineItem
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Return AccessibleStates.Selected Or AccessibleStates.Focused Or AccessibleStates.Selectable Or AccessibleStates.Focusable
                End Get
            End Property

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return mParent
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Dim lBounds As Rectangle
                    If mParent.mTree.SelectedNode IsNot Nothing AndAlso mParent.mTree.GetRowBounds(mParent.mTree.SelectedNode, lBounds) Then
                        Return mParent.mTree.RectangleToScreen(lBounds)
                    End If
                    Return Rectangle.Empty
                End Get
            End Property

        End Class

    End Class

#End Region

#Region "Tree"

    ''' <summary>
    ''' A self-drawn tree with an invisible Root, multi-selection by SelectionMode, node images by
    ''' index from StateImageList (or ImageList when that is not set), plus/minus boxes, keyboard
    ''' navigation, scroll bars and drag start. ItemDrag hands over a TreeNodeAdv() array: the
    ''' pressed node first, then the other selected nodes.
    ''' </summary>
    Public Class TreeViewAdv
        Inherits System.Windows.Forms.Control

#Region "Members"

        Private Const cIndent As Integer = 19
        Private Const cImageSize As Integer = 16
        Private Const cImageGap As Integer = 3
        Private Const cTextPadding As Integer = 2
        Private Const cBorder As Integer = 1
        Private Const cWheelRows As Integer = 3

        Private ReadOnly mRoot As TreeNodeAdv
        Private ReadOnly mSelectedNodes As SelectedNodesCollection
        Private mSelectedNode As TreeNodeAdv
        Private mAnchorNode As TreeNodeAdv
        Private mImageList As ImageList
        Private mStateImageList As ImageList
        Private mSelectionMode As TreeSelectionMode = TreeSelectionMode.Single
        Private mShowPlusMinus As Boolean = True
        Private mShowRootLines As Boolean = True
        Private mHideSelection As Boolean = True
        Private mFullRowSelect As Boolean
        Private mBorderColor As Color = SystemColors.ControlDark
        Private mAllowMouseBasedSelection As Boolean = True
        Private mHorizontalThumbTrack As Boolean
        Private mVerticalThumbTrack As Boolean
        Private mKeepDottedSelection As Boolean
        Private mKeepDragCapturePoint As Boolean
        Private mSmartSizeBox As Boolean
        Private ReadOnly mBaseStylePairs As New List(Of StyleNamePair)
        Private ReadOnly mHelpTextControl As TipControl
        Private ReadOnly mToolTipControl As TipControl

        Private mUpdateCount As Integer
        Private mLayoutValid As Boolean
        Private ReadOnly mRows As New List(Of TreeNodeAdv)
        Private mContentWidth As Integer
        Private mFontGeneration As Integer
        Private ReadOnly mVScroll As VScrollBar
        Private ReadOnly mHScroll As HScrollBar

        Private mMouseDownNode As TreeNodeAdv
        Private mMouseDownPoint As Point
        Private mMouseDownButton As MouseButtons
        Private mPendingSingleSelect As Boolean
        Private mLastDownOnPlusMinus As Boolean
        Private mDraggingOwnNodes As Boolean

        Private mDragHighlightNode As TreeNodeAdv
        Private mDragHighlightPosition As TreeViewDropPositions
        Private mDragHighlightFrame As Boolean

#End Region

#Region "Events"

        Public Event BeforeSelect(ByVal sender As Object, ByVal args As TreeViewAdvCancelableSelectionEventArgs)
        Public Event AfterSelect As EventHandler
        Public Event AfterExpand(ByVal sender As Object, ByVal e As TreeViewAdvNodeEventArgs)
        Public Event ItemDrag As ItemDragEventHandler
        Public Event VerticalScroll As ScrollEventHandler

#End Region

#Region "Construction"

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            ForeColor = SystemColors.WindowText
            TabStop = True

            mRoot = New TreeNodeAdv(Me)
            mSelectedNodes = New SelectedNodesCollection(Me, Nothing)
            mHelpTextControl = New TipControl()
            mToolTipControl = New TipControl()

            mVScroll = New VScrollBar()
            mVScroll.Visible = False
            mVScroll.TabStop = False
            AddHandler mVScroll.Scroll, AddressOf mVScroll_Scroll
            mHScroll = New HScrollBar()
            mHScroll.Visible = False
            mHScroll.TabStop = False
            AddHandler mHScroll.Scroll, AddressOf mHScroll_Scroll
            Controls.Add(mVScroll)
            Controls.Add(mHScroll)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The top nodes: the same collection as Root.Nodes.
        ''' </summary>
        Public ReadOnly Property Nodes() As TreeNodeAdvCollection
            Get
                Return mRoot.Nodes
            End Get
        End Property

        Public ReadOnly Property Root() As TreeNodeAdv
            Get
                Return mRoot
            End Get
        End Property

        Public ReadOnly Property SelectedNodes() As SelectedNodesCollection
            Get
                Return mSelectedNodes
            End Get
        End Property

        ''' <summary>
        ''' The current node. Setting it makes the node the whole selection (with BeforeSelect and
        ''' AfterSelect when that changes the selection); Nothing clears the selection.
        ''' </summary>
        Public Property SelectedNode() As TreeNodeAdv
            Get
                Return mSelectedNode
            End Get
            Set(ByVal value As TreeNodeAdv)
                If value Is Nothing Then
                    ChangeSelection(New List(Of TreeNodeAdv)(), Nothing)
                ElseIf value.TreeView Is Me AndAlso Not value.IsRoot Then
                    ChangeSelection(New List(Of TreeNodeAdv)(New TreeNodeAdv() {value}), value)
                    mAnchorNode = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Node images; StateImageList is used when both are set.
        ''' </summary>
        Public Property ImageList() As ImageList
            Get
                Return mImageList
            End Get
            Set(ByVal value As ImageList)
                mImageList = value
                OnNodesChanged(True)
            End Set
        End Property

        Public Property StateImageList() As ImageList
            Get
                Return mStateImageList
            End Get
            Set(ByVal value As ImageList)
                mStateImageList = value
                OnNodesChanged(True)
            End Set
        End Property

        ''' <summary>
        ''' Switching to Single keeps only the current node (or the first one) selected, without an
        ''' event.
        ''' </summary>
        Public Property SelectionMode() As TreeSelectionMode
            Get
                Return mSelectionMode
            End Get
            Set(ByVal value As TreeSelectionMode)
                mSelectionMode = value
                If value = TreeSelectionMode.Single AndAlso mSelectedNodes.Count > 1 Then
                    Dim lKeep As TreeNodeAdv = mSelectedNodes(0)
                    If mSelectedNodes.Contains(mSelectedNode) Then lKeep = mSelectedNode
                    mSelectedNodes.SetNodes(New TreeNodeAdv() {lKeep})
                End If
            End Set
        End Property

        Public Property ShowPlusMinus() As Boolean
            Get
                Return mShowPlusMinus
            End Get
            Set(ByVal value As Boolean)
                mShowPlusMinus = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Whether the top nodes get a plus/minus column of their own.
        ''' </summary>
        Public Property ShowRootLines() As Boolean
            Get
                Return mShowRootLines
            End Get
            Set(ByVal value As Boolean)
                mShowRootLines = value
                OnNodesChanged(True)
            End Set
        End Property

        ''' <summary>
        ''' When False the selection stays marked while the tree has no focus.
        ''' </summary>
        Public Property HideSelection() As Boolean
            Get
                Return mHideSelection
            End Get
            Set(ByVal value As Boolean)
                mHideSelection = value
                Invalidate()
            End Set
        End Property

        Public Property FullRowSelect() As Boolean
            Get
                Return mFullRowSelect
            End Get
            Set(ByVal value As Boolean)
                mFullRowSelect = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return mBorderColor
            End Get
            Set(ByVal value As Color)
                mBorderColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' First visible row.
        ''' </summary>
        Public Property VScrollPos() As Integer
            Get
                Return mVScroll.Value
            End Get
            Set(ByVal value As Integer)
                EnsureLayout()
                ScrollToRow(value)
            End Set
        End Property

        Public Property AllowMouseBasedSelection() As Boolean
            Get
                Return mAllowMouseBasedSelection
            End Get
            Set(ByVal value As Boolean)
                mAllowMouseBasedSelection = value
            End Set
        End Property

        Public Property HorizontalThumbTrack() As Boolean
            Get
                Return mHorizontalThumbTrack
            End Get
            Set(ByVal value As Boolean)
                mHorizontalThumbTrack = value
            End Set
        End Property

        Public Property VerticalThumbTrack() As Boolean
            Get
                Return mVerticalThumbTrack
            End Get
            Set(ByVal value As Boolean)
                mVerticalThumbTrack = value
            End Set
        End Property

        Public Property KeepDottedSelection() As Boolean
            Get
                Return mKeepDottedSelection
            End Get
            Set(ByVal value As Boolean)
                mKeepDottedSelection = value
            End Set
        End Property

        Public Property KeepDragCapturePoint() As Boolean
            Get
                Return mKeepDragCapturePoint
            End Get
            Set(ByVal value As Boolean)
                mKeepDragCapturePoint = value
            End Set
        End Property

        Public Property SmartSizeBox() As Boolean
            Get
                Return mSmartSizeBox
            End Get
            Set(ByVal value As Boolean)
                mSmartSizeBox = value
            End Set
        End Property

        Public ReadOnly Property BaseStylePairs() As List(Of StyleNamePair)
            Get
                Return mBaseStylePairs
            End Get
        End Property

        ''' <summary>
        ''' Settings of the help text box; the tree keeps them but shows no help text.
        ''' </summary>
        Public ReadOnly Property HelpTextControl() As TipControl
            Get
                Return mHelpTextControl
            End Get
        End Property

        ''' <summary>
        ''' Settings of the node tooltip box; the tree keeps them but shows no tooltip.
        ''' </summary>
        Public ReadOnly Property ToolTipControl() As TipControl
            Get
                Return mToolTipControl
            End Get
        End Property

        ''' <summary>
        ''' True while a drag that began in this tree is under way.
        ''' </summary>
        Friend ReadOnly Property IsDraggingOwnNodes() As Boolean
            Get
                Return mDraggingOwnNodes
            End Get
        End Property

        Private ReadOnly Property RowHeight() As Integer
            Get
                Return Math.Max(Font.Height + 2, cImageSize + 2)
            End Get
        End Property

        Private ReadOnly Property NodeImages() As ImageList
            Get
                If mStateImageList IsNot Nothing Then Return mStateImageList
                Return mImageList
            End Get
        End Property

        ''' <summary>
        ''' The area the rows are drawn in: inside the border, left of and above the scroll bars.
        ''' </summary>
        Private ReadOnly Property RowArea() As Rectangle
            Get
                Dim lWidth As Integer = ClientSize.Width - 2 * cBorder
                Dim lHeight As Integer = ClientSize.Height - 2 * cBorder
                If mVScroll.Visible Then lWidth -= mVScroll.Width
                If mHScroll.Visible Then lHeight -= mHScroll.Height
                Return New Rectangle(cBorder, cBorder, Math.Max(0, lWidth), Math.Max(0, lHeight))
            End Get
        End Property

#End Region

#Region "Public methods"

        Public Sub BeginUpdate()
            mUpdateCount += 1
        End Sub

        Public Sub EndUpdate()
            If mUpdateCount > 0 Then
                mUpdateCount -= 1
            End If
            If mUpdateCount = 0 Then
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' The node on the row at the client point, or Nothing; never Root. A node's plus/minus
        ''' box is not part of the node.
        ''' </summary>
        Public Function GetNodeAtPoint(ByVal pX As Integer, ByVal pY As Integer) As TreeNodeAdv
            Dim lNode As TreeNodeAdv = GetRowAtPoint(pX, pY)
            If lNode IsNot Nothing AndAlso IsOnPlusMinus(lNode, pX) Then Return Nothing
            Return lNode
        End Function

        Public Function GetNodeAtPoint(ByVal pPoint As Point) As TreeNodeAdv
            Return GetNodeAtPoint(pPoint.X, pPoint.Y)
        End Function

#End Region

#Region "Raising events"

        Protected Overridable Sub OnBeforeSelect(ByVal e As TreeViewAdvCancelableSelectionEventArgs)
            RaiseEvent BeforeSelect(Me, e)
        End Sub

        Protected Overridable Sub OnAfterSelect(ByVal e As EventArgs)
            RaiseEvent AfterSelect(Me, e)
        End Sub

        Protected Overridable Sub OnAfterExpand(ByVal e As TreeViewAdvNodeEventArgs)
            RaiseEvent AfterExpand(Me, e)
        End Sub

        Protected Overridable Sub OnAfterCollapse(ByVal e As TreeViewAdvNodeEventArgs)
        End Sub

        Protected Overridable Sub OnItemDrag(ByVal e As ItemDragEventArgs)
            RaiseEvent ItemDrag(Me, e)
        End Sub

        Protected Overridable Sub OnVerticalScroll(ByVal e As ScrollEventArgs)
            RaiseEvent VerticalScroll(Me, e)
        End Sub

        Friend Sub RaiseAfterSelect()
            OnAfterSelect(EventArgs.Empty)
        End Sub

#End Region

#Region "Selection"

        ''' <summary>
        ''' Makes pTarget the selection: BeforeSelect gets it as a collection of its own, and
        ''' whatever its handlers leave in SelectedNodes is then replaced by it (or, on Cancel, by
        ''' the selection as it was), so Root never stays selected. AfterSelect follows.
        ''' </summary>
        Private Sub ChangeSelection(ByVal pTarget As List(Of TreeNodeAdv), ByVal pCurrent As TreeNodeAdv)
            If IsSameSelection(pTarget) Then
                If pCurrent IsNot mSelectedNode Then
                    mSelectedNode = pCurrent
                    EnsureVisible(pCurrent)
                    Invalidate()
                End If
                Return
            End If

            Dim lPrevious As List(Of TreeNodeAdv) = mSelectedNodes.ToList()
            Dim lArgs As New TreeViewAdvCancelableSelectionEventArgs(New SelectedNodesCollection(Nothing, pTarget))
            OnBeforeSelect(lArgs)
            If lArgs.Cancel Then
                mSelectedNodes.SetNodes(lPrevious)
                Return
            End If
            mSelectedNodes.SetNodes(pTarget)
            mSelectedNode = pCurrent
            EnsureVisible(pCurrent)
            OnAfterSelect(EventArgs.Empty)
        End Sub

        Private Function IsSameSelection(ByVal pTarget As List(Of TreeNodeAdv)) As Boolean
            If pTarget.Count <> mSelectedNodes.Count Then Return False
            For lIndex As Integer = 0 To pTarget.Count - 1
                If pTarget(lIndex) IsNot mSelectedNodes(lIndex) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Whether pNode may join a selection that holds pOther, by SelectionMode.
        ''' </summary>
        Private Function MaySelectTogether(ByVal pNode As TreeNodeAdv, ByVal pOther As TreeNodeAdv) As Boolean
            Select Case mSelectionMode
                Case TreeSelectionMode.MultiSelectSameLevel
                    Return pNode.Level = pOther.Level
                Case TreeSelectionMode.MultiSelectSameParent
                    Return pNode.Parent Is pOther.Parent
                Case Else
                    Return pNode Is pOther
            End Select
        End Function

        ''' <summary>
        ''' Ctrl: adds or removes the node. Shift: the rows from the anchor to the node that may be
        ''' selected with the anchor. Otherwise the node alone, except that pressing an already
        ''' selected node keeps the selection for a drag until the button is released.
        ''' </summary>
        Private Sub SelectByMouse(ByVal pNode As TreeNodeAdv, ByVal pButton As MouseButtons)
            Dim lModifiers As Keys = Control.ModifierKeys
            Dim lMulti As Boolean = mSelectionMode <> TreeSelectionMode.Single AndAlso pButton = MouseButtons.Left

            If lMulti AndAlso (lModifiers And Keys.Control) = Keys.Control Then
                Dim lTarget As List(Of TreeNodeAdv) = mSelectedNodes.ToList()
                If lTarget.Contains(pNode) Then
                    lTarget.Remove(pNode)
                ElseIf lTarget.Count = 0 OrElse MaySelectTogether(pNode, lTarget(0)) Then
                    lTarget.Add(pNode)
                Else
                    lTarget = New List(Of TreeNodeAdv)(New TreeNodeAdv() {pNode})
                End If
                ChangeSelection(lTarget, pNode)
                mAnchorNode = pNode
            ElseIf lMulti AndAlso (lModifiers And Keys.Shift) = Keys.Shift Then
                SelectRange(pNode)
            ElseIf mSelectedNodes.Contains(pNode) Then
                mPendingSingleSelect = mSelectedNodes.Count > 1 AndAlso pButton = MouseButtons.Left
                mSelectedNode = pNode
                mAnchorNode = pNode
                Invalidate()
            Else
                ChangeSelection(New List(Of TreeNodeAdv)(New TreeNodeAdv() {pNode}), pNode)
                mAnchorNode = pNode
            End If
        End Sub

        ''' <summary>
        ''' Selects the visible rows from the anchor to pNode that may be selected with the anchor.
        ''' </summary>
        Private Sub SelectRange(ByVal pNode As TreeNodeAdv)
            EnsureLayout()
            Dim lAnchor As TreeNodeAdv = mAnchorNode
            If lAnchor Is Nothing OrElse lAnchor.TreeView IsNot Me OrElse Not mRows.Contains(lAnchor) Then
                lAnchor = pNode
                mAnchorNode = pNode
            End If
            Dim lFrom As Integer = mRows.IndexOf(lAnchor)
            Dim lTo As Integer = mRows.IndexOf(pNode)
            Dim lStep As Integer = If(lTo >= lFrom, 1, -1)
            Dim lTarget As New List(Of TreeNodeAdv)
            For lIndex As Integer = lFrom To lTo Step lStep
                If mRows(lIndex) Is lAnchor OrElse MaySelectTogether(mRows(lIndex), lAnchor) Then
                    lTarget.Add(mRows(lIndex))
                End If
            Next
            ChangeSelection(lTarget, pNode)
        End Sub

        ''' <summary>
        ''' Drops removed nodes from the selection and the tree's other node references.
        ''' </summary>
        Friend Sub OnNodesRemoved()
            mSelectedNodes.RemoveDetached()
            If mSelectedNode IsNot Nothing AndAlso mSelectedNode.TreeView IsNot Me Then mSelectedNode = Nothing
            If mAnchorNode IsNot Nothing AndAlso mAnchorNode.TreeView IsNot Me Then mAnchorNode = Nothing
            If mMouseDownNode IsNot Nothing AndAlso mMouseDownNode.TreeView IsNot Me Then mMouseDownNode = Nothing
            If mDragHighlightNode IsNot Nothing AndAlso mDragHighlightNode.TreeView IsNot Me Then mDragHighlightNode = Nothing
        End Sub

#End Region

#Region "Expand and collapse"

        Friend Sub ExpandNode(ByVal pNode As TreeNodeAdv)
            Dim lArgs As New TreeViewAdvNodeEventArgs(pNode)
            pNode.SetExpanded(True)
            OnNodesChanged(True)
            OnAfterExpand(lArgs)
        End Sub

        ''' <summary>
        ''' A current node hidden by the collapse hands its place to pNode; the selection stays.
        ''' </summary>
        Private Sub CollapseNode(ByVal pNode As TreeNodeAdv)
            pNode.SetExpanded(False)
            Dim lNode As TreeNodeAdv = mSelectedNode
            While lNode IsNot Nothing
                If lNode.Parent Is pNode Then
                    mSelectedNode = pNode
                    Exit While
                End If
                lNode = lNode.Parent
            End While
            OnNodesChanged(True)
            OnAfterCollapse(New TreeViewAdvNodeEventArgs(pNode))
        End Sub

        Private Sub ToggleNode(ByVal pNode As TreeNodeAdv)
            If pNode.Expanded Then
                CollapseNode(pNode)
            Else
                pNode.Expand()
            End If
        End Sub

#End Region

#Region "Layout"

        ''' <summary>
        ''' Node texts, images or the node structure changed.
        ''' </summary>
        Friend Sub OnNodesChanged(ByVal pLayout As Boolean)
            If pLayout Then
                mLayoutValid = False
            End If
            If mUpdateCount = 0 Then
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Lists the visible rows, measures them and sets up the scroll bars.
        ''' </summary>
        Private Sub EnsureLayout()
            If mLayoutValid Then Return
            mRows.Clear()
            AddVisibleRows(mRoot)
            mContentWidth = 0
            For Each lNode As TreeNodeAdv In mRows
                mContentWidth = Math.Max(mContentWidth, TextLeft(lNode) + TextWidth(lNode) + cTextPadding)
            Next
            mLayoutValid = True
            UpdateScrollBars()
        End Sub

        Private Sub AddVisibleRows(ByVal pParent As TreeNodeAdv)
            For lIndex As Integer = 0 To pParent.Nodes.Count - 1
                Dim lNode As TreeNodeAdv = pParent.Nodes(lIndex)
                mRows.Add(lNode)
                If lNode.Expanded Then
                    AddVisibleRows(lNode)
                End If
            Next
        End Sub

        Private Sub UpdateScrollBars()
            Dim lRowHeight As Integer = RowHeight
            Dim lWidth As Integer = ClientSize.Width - 2 * cBorder
            Dim lHeight As Integer = ClientSize.Height - 2 * cBorder
            Dim lNeedV As Boolean = mRows.Count * lRowHeight > lHeight
            Dim lNeedH As Boolean = mContentWidth > lWidth - If(lNeedV, mVScroll.Width, 0)
            If lNeedH AndAlso Not lNeedV Then
                lNeedV = mRows.Count * lRowHeight > lHeight - mHScroll.Height
            End If
            Dim lAreaWidth As Integer = Math.Max(1, lWidth - If(lNeedV, mVScroll.Width, 0))
            Dim lAreaHeight As Integer = Math.Max(1, lHeight - If(lNeedH, mHScroll.Height, 0))

            mVScroll.SetBounds(ClientSize.Width - cBorder - mVScroll.Width, cBorder, mVScroll.Width, lAreaHeight)
            mHScroll.SetBounds(cBorder, ClientSize.Height - cBorder - mHScroll.Height, lAreaWidth, mHScroll.Height)

            Dim lPageRows As Integer = Math.Max(1, lAreaHeight \ lRowHeight)
            SetScrollRange(mVScroll, lNeedV, mRows.Count, lPageRows, 1)
            SetScrollRange(mHScroll, lNeedH, mContentWidth, lAreaWidth, cIndent)
        End Sub

        Private Shared Sub SetScrollRange(ByVal pBar As ScrollBar, ByVal pNeeded As Boolean, ByVal pTotal As Integer, ByVal pPage As Integer, ByVal pSmallChange As Integer)
            If pNeeded Then
                pBar.Minimum = 0
                pBar.Maximum = Math.Max(0, pTotal - 1)
                pBar.LargeChange = Math.Max(1, pPage)
                pBar.SmallChange = pSmallChange
                pBar.Value = Math.Min(pBar.Value, Math.Max(0, pTotal - pPage))
            Else
                pBar.Value = 0
            End If
            pBar.Visible = pNeeded
        End Sub

        Private Function MaxFirstRow() As Integer
            Return Math.Max(0, mRows.Count - Math.Max(1, RowArea.Height \ RowHeight))
        End Function

        Private Sub ScrollToRow(ByVal pRow As Integer)
            Dim lValue As Integer = Math.Max(0, Math.Min(pRow, MaxFirstRow()))
            If lValue <> mVScroll.Value Then
                mVScroll.Value = lValue
                Invalidate()
            End If
        End Sub

        Private Sub EnsureVisible(ByVal pNode As TreeNodeAdv)
            If pNode Is Nothing Then Return
            EnsureLayout()
            Dim lRow As Integer = mRows.IndexOf(pNode)
            If lRow < 0 Then Return
            Dim lPageRows As Integer = Math.Max(1, RowArea.Height \ RowHeight)
            If lRow < mVScroll.Value Then
                ScrollToRow(lRow)
            ElseIf lRow >= mVScroll.Value + lPageRows Then
                ScrollToRow(lRow - lPageRows + 1)
            End If
        End Sub

        ''' <summary>
        ''' Number of plus/minus columns left of the node's image.
        ''' </summary>
        Private Function IndentColumns(ByVal pNode As TreeNodeAdv) As Integer
            Return pNode.Level - 1 + If(mShowRootLines, 1, 0)
        End Function

        ''' <summary>
        ''' Left edge of the node's image (or text, without images), in content coordinates.
        ''' </summary>
        Private Function ItemLeft(ByVal pNode As TreeNodeAdv) As Integer
            Return cTextPadding + IndentColumns(pNode) * cIndent
        End Function

        Private Function TextLeft(ByVal pNode As TreeNodeAdv) As Integer
            Dim lLeft As Integer = ItemLeft(pNode)
            If NodeImages IsNot Nothing Then
                lLeft += cImageSize + cImageGap
            End If
            Return lLeft
        End Function

        Private Function TextWidth(ByVal pNode As TreeNodeAdv) As Integer
            If pNode.mTextWidthGeneration <> mFontGeneration Then
                Dim lText As String = If(pNode.Text, String.Empty)
                pNode.mTextWidth = TextRenderer.MeasureText(lText, Font, Size.Empty, TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine).Width + 2 * cTextPadding
                pNode.mTextWidthGeneration = mFontGeneration
            End If
            Return pNode.mTextWidth
        End Function

        ''' <summary>
        ''' Client bounds of the node's row, when it is a visible row.
        ''' </summary>
        Friend Function GetRowBounds(ByVal pNode As TreeNodeAdv, ByRef pBounds As Rectangle) As Boolean
            EnsureLayout()
            Dim lRow As Integer = mRows.IndexOf(pNode)
            If lRow < 0 Then Return False
            Dim lArea As Rectangle = RowArea
            pBounds = New Rectangle(lArea.Left, lArea.Top + (lRow - mVScroll.Value) * RowHeight, lArea.Width, RowHeight)
            Return True
        End Function

        Private Function GetRowAtPoint(ByVal pX As Integer, ByVal pY As Integer) As TreeNodeAdv
            EnsureLayout()
            Dim lArea As Rectangle = RowArea
            If Not lArea.Contains(pX, pY) Then Return Nothing
            Dim lRow As Integer = (pY - lArea.Top) \ RowHeight + mVScroll.Value
            If lRow < 0 OrElse lRow >= mRows.Count Then Return Nothing
            Return mRows(lRow)
        End Function

        Private Function IsOnPlusMinus(ByVal pNode As TreeNodeAdv, ByVal pX As Integer) As Boolean
            If Not mShowPlusMinus OrElse Not pNode.HasChildren OrElse IndentColumns(pNode) < 1 Then Return False
            Dim lLeft As Integer = RowArea.Left - mHScroll.Value + ItemLeft(pNode) - cIndent
            Return pX >= lLeft AndAlso pX < lLeft + cIndent
        End Function

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If mLayoutValid Then
                UpdateScrollBars()
            End If
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            mFontGeneration += 1
            mLayoutValid = False
            MyBase.OnFontChanged(e)
        End Sub

#End Region

#Region "Drawing"

        ''' <summary>
        ''' Marks pNode as the drop target: a line above or below it, a frame on it, or with
        ''' pFrame also a frame around it.
        ''' </summary>
        Friend Sub SetDragHighlight(ByVal pNode As TreeNodeAdv, ByVal pPosition As TreeViewDropPositions, ByVal pFrame As Boolean)
            If pNode Is mDragHighlightNode AndAlso pPosition = mDragHighlightPosition AndAlso pFrame = mDragHighlightFrame Then Return
            mDragHighlightNode = pNode
            mDragHighlightPosition = pPosition
            mDragHighlightFrame = pFrame
            Invalidate()
            Update()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            Dim lGraphics As Graphics = e.Graphics
            lGraphics.Clear(BackColor)

            Dim lArea As Rectangle = RowArea
            Dim lRowHeight As Integer = RowHeight
            Dim lState As System.Drawing.Drawing2D.GraphicsState = lGraphics.Save()
            lGraphics.SetClip(lArea)
            Dim lLastRow As Integer = Math.Min(mRows.Count - 1, mVScroll.Value + lArea.Height \ lRowHeight)
            For lRow As Integer = mVScroll.Value To lLastRow
                DrawRow(lGraphics, mRows(lRow), New Rectangle(lArea.Left, lArea.Top + (lRow - mVScroll.Value) * lRowHeight, lArea.Width, lRowHeight))
            Next
            lGraphics.Restore(lState)

            If mVScroll.Visible AndAlso mHScroll.Visible Then
                lGraphics.FillRectangle(SystemBrushes.Control, mVScroll.Left, mHScroll.Top, mVScroll.Width, mHScroll.Height)
            End If
            Using lPen As New Pen(mBorderColor)
                lGraphics.DrawRectangle(lPen, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawRow(ByVal pGraphics As Graphics, ByVal pNode As TreeNodeAdv, ByVal pRow As Rectangle)
            Dim lLeft As Integer = pRow.Left - mHScroll.Value
            Dim lItemLeft As Integer = lLeft + ItemLeft(pNode)
            Dim lTextLeft As Integer = lLeft + TextLeft(pNode)
            Dim lTextBounds As New Rectangle(lTextLeft, pRow.Top, TextWidth(pNode), pRow.Height)

            If mShowPlusMinus AndAlso pNode.HasChildren AndAlso IndentColumns(pNode) >= 1 Then
                DrawPlusMinus(pGraphics, pNode.Expanded, lItemLeft - cIndent, pRow)
            End If

            Dim lImages As ImageList = NodeImages
            Dim lImageIndex As Integer = pNode.CurrentImageIndex
            If lImages IsNot Nothing AndAlso lImageIndex >= 0 AndAlso lImageIndex < lImages.Images.Count Then
                lImages.Draw(pGraphics, lItemLeft, pRow.Top + (pRow.Height - cImageSize) \ 2, cImageSize, cImageSize, lImageIndex)
            End If

            Dim lTextColor As Color = ForeColor
            If mSelectedNodes.Contains(pNode) AndAlso (Focused OrElse Not mHideSelection) Then
                Dim lMark As Rectangle = lTextBounds
                If mFullRowSelect Then
                    lMark = New Rectangle(lTextLeft, pRow.Top, Math.Max(lTextBounds.Width, pRow.Right - lTextLeft), pRow.Height)
                End If
                If Focused Then
                    pGraphics.FillRectangle(SystemBrushes.Highlight, lMark)
                    lTextColor = SystemColors.HighlightText
                Else
                    pGraphics.FillRectangle(SystemBrushes.ControlDark, lMark)
                    lTextColor = SystemColors.ControlText
                End If
            End If
            TextRenderer.DrawText(pGraphics, If(pNode.Text, String.Empty), Font, lTextBounds, lTextColor, _
                                  TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
            If Focused AndAlso pNode Is mSelectedNode Then
                ControlPaint.DrawFocusRectangle(pGraphics, lTextBounds)
            End If

            If pNode Is mDragHighlightNode Then
                Using lPen As New Pen(ForeColor, 2)
                    Select Case mDragHighlightPosition
                        Case TreeViewDropPositions.AboveNode
                            pGraphics.DrawLine(lPen, lItemLeft, pRow.Top + 1, lTextBounds.Right, pRow.Top + 1)
                        Case TreeViewDropPositions.BelowNode
                            pGraphics.DrawLine(lPen, lItemLeft, pRow.Bottom - 1, lTextBounds.Right, pRow.Bottom - 1)
                    End Select
                    If mDragHighlightPosition = TreeViewDropPositions.OnNode OrElse mDragHighlightFrame Then
                        pGraphics.DrawRectangle(lPen, lTextBounds.Left + 1, lTextBounds.Top + 1, lTextBounds.Width - 2, lTextBounds.Height - 3)
                    End If
                End Using
            End If
        End Sub

        Private Sub DrawPlusMinus(ByVal pGraphics As Graphics, ByVal pExpanded As Boolean, ByVal pColumnLeft As Integer, ByVal pRow As Rectangle)
            Const cBox As Integer = 8
            Dim lLeft As Integer = pColumnLeft + (cIndent - cBox) \ 2
            Dim lTop As Integer = pRow.Top + (pRow.Height - cBox) \ 2
            pGraphics.FillRectangle(SystemBrushes.Window, lLeft, lTop, cBox, cBox)
            pGraphics.DrawRectangle(SystemPens.ControlDark, lLeft, lTop, cBox, cBox)
            pGraphics.DrawLine(SystemPens.ControlText, lLeft + 2, lTop + cBox \ 2, lLeft + cBox - 2, lTop + cBox \ 2)
            If Not pExpanded Then
                pGraphics.DrawLine(SystemPens.ControlText, lLeft + cBox \ 2, lTop + 2, lLeft + cBox \ 2, lTop + cBox - 2)
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

#End Region

#Region "Mouse"

        ''' <summary>
        ''' The selection is made before the MouseDown event, so that handlers see it.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If CanFocus AndAlso Not Focused Then
                Focus()
            End If
            mPendingSingleSelect = False
            mMouseDownNode = Nothing
            mLastDownOnPlusMinus = False
            Dim lNode As TreeNodeAdv = GetRowAtPoint(e.X, e.Y)
            If lNode IsNot Nothing Then
                If e.Button = MouseButtons.Left AndAlso IsOnPlusMinus(lNode, e.X) Then
                    mLastDownOnPlusMinus = True
                    ToggleNode(lNode)
                ElseIf e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then
                    mMouseDownNode = lNode
                    mMouseDownPoint = e.Location
                    mMouseDownButton = e.Button
                    If mAllowMouseBasedSelection Then
                        SelectByMouse(lNode, e.Button)
                    End If
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' Moving a pressed node further than the drag size raises ItemDrag.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If mMouseDownNode Is Nothing OrElse (e.Button And mMouseDownButton) = MouseButtons.None Then Return
            Dim lDragSize As Size = SystemInformation.DragSize
            If Math.Abs(e.X - mMouseDownPoint.X) <= lDragSize.Width \ 2 AndAlso Math.Abs(e.Y - mMouseDownPoint.Y) <= lDragSize.Height \ 2 Then Return

            Dim lNode As TreeNodeAdv = mMouseDownNode
            mMouseDownNode = Nothing
            mPendingSingleSelect = False
            Dim lDragged As New List(Of TreeNodeAdv)
            lDragged.Add(lNode)
            If mSelectedNodes.Contains(lNode) Then
                For Each lSelected As TreeNodeAdv In mSelectedNodes
                    If lSelected IsNot lNode Then lDragged.Add(lSelected)
                Next
            End If
            mDraggingOwnNodes = True
            Try
                OnItemDrag(New ItemDragEventArgs(mMouseDownButton, lDragged.ToArray()))
            Finally
                mDraggingOwnNodes = False
            End Try
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If mPendingSingleSelect AndAlso mMouseDownNode IsNot Nothing AndAlso mMouseDownNode.TreeView Is Me Then
                ChangeSelection(New List(Of TreeNodeAdv)(New TreeNodeAdv() {mMouseDownNode}), mMouseDownNode)
            End If
            mPendingSingleSelect = False
            mMouseDownNode = Nothing
            MyBase.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' A double click on a plus/minus box only toggles the node.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            If Not mLastDownOnPlusMinus Then
                MyBase.OnDoubleClick(e)
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Not mVScroll.Visible Then Return
            Dim lOld As Integer = mVScroll.Value
            ScrollToRow(lOld - (e.Delta \ 120) * cWheelRows)
            If mVScroll.Value <> lOld Then
                OnVerticalScroll(New ScrollEventArgs(ScrollEventType.ThumbPosition, lOld, mVScroll.Value, ScrollOrientation.VerticalScroll))
            End If
        End Sub

        Private Sub mVScroll_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            Invalidate()
            OnVerticalScroll(e)
        End Sub

        Private Sub mHScroll_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            Invalidate()
        End Sub

#End Region

#Region "Keyboard"

        Protected Overrides Function IsInputKey(ByVal pKeyData As Keys) As Boolean
            Select Case pKeyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(pKeyData)
        End Function

        ''' <summary>
        ''' After the KeyDown event: Up, Down, Home, End and the page keys move the current node
        ''' and select it (with Shift, the range from the anchor); Right expands or goes to the
        ''' first child, Left collapses or goes to the parent; + and - expand and collapse. Keys
        ''' with Alt or Ctrl, and Left or Right with Shift, are left to the handlers.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse e.Alt OrElse e.Control Then Return
            EnsureLayout()
            If mRows.Count = 0 Then Return

            Dim lCurrent As TreeNodeAdv = mSelectedNode
            Dim lRow As Integer = If(lCurrent Is Nothing, -1, mRows.IndexOf(lCurrent))
            Dim lPageRows As Integer = Math.Max(1, RowArea.Height \ RowHeight)
            Dim lTargetRow As Integer = -2

            Select Case e.KeyCode
                Case Keys.Up
                    lTargetRow = Math.Max(0, lRow - 1)
                Case Keys.Down
                    lTargetRow = Math.Min(mRows.Count - 1, lRow + 1)
                Case Keys.PageUp
                    lTargetRow = Math.Max(0, lRow - lPageRows)
                Case Keys.PageDown
                    lTargetRow = Math.Min(mRows.Count - 1, Math.Max(0, lRow) + lPageRows)
                Case Keys.Home
                    lTargetRow = 0
                Case Keys.End
                    lTargetRow = mRows.Count - 1
                Case Keys.Right
                    If e.Shift OrElse lCurrent Is Nothing OrElse Not lCurrent.HasChildren Then Return
                    If lCurrent.Expanded Then
                        lTargetRow = lRow + 1
                    Else
                        lCurrent.Expand()
                    End If
                Case Keys.Left
                    If e.Shift OrElse lCurrent Is Nothing Then Return
                    If lCurrent.Expanded AndAlso lCurrent.HasChildren Then
                        CollapseNode(lCurrent)
                    ElseIf lCurrent.Parent IsNot Nothing AndAlso Not lCurrent.Parent.IsRoot Then
                        lTargetRow = mRows.IndexOf(lCurrent.Parent)
                    End If
                Case Keys.Add
                    If lCurrent IsNot Nothing AndAlso Not lCurrent.Expanded Then lCurrent.Expand()
                Case Keys.Subtract
                    If lCurrent IsNot Nothing AndAlso lCurrent.Expanded Then CollapseNode(lCurrent)
                Case Else
                    Return
            End Select
            e.Handled = True

            If lTargetRow >= 0 AndAlso lTargetRow < mRows.Count Then
                Dim lTarget As TreeNodeAdv = mRows(lTargetRow)
                If e.Shift AndAlso mSelectionMode <> TreeSelectionMode.Single Then
                    SelectRange(lTarget)
                Else
                    ChangeSelection(New List(Of TreeNodeAdv)(New TreeNodeAdv() {lTarget}), lTarget)
                    mAnchorNode = lTarget
                End If
            End If
        End Sub

#End Region

#Region "Accessibility"

        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New TreeViewAdvAcessibleObject(Me)
        End Function

#End Region

#Region "Nested types"

        ''' <summary>
        ''' A text box's settings (help text, node tooltip). It is never added to the tree's
        ''' controls and never shown.
        ''' </summary>
        Public Class TipControl
            Inherits System.Windows.Forms.Control

            Private mBackgroundColor As Syncfusion.Drawing.BrushInfo
            Private mBorder3DStyle As System.Windows.Forms.Border3DStyle = System.Windows.Forms.Border3DStyle.Sunken
            Private mBorderSingle As ButtonBorderStyle = ButtonBorderStyle.Solid
            Private mBorderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Private mIgnoreKeys As Boolean
            Private mRestrictWidth As Integer

            Public Property BackgroundColor() As Syncfusion.Drawing.BrushInfo
                Get
                    Return mBackgroundColor
                End Get
                Set(ByVal value As Syncfusion.Drawing.BrushInfo)
                    mBackgroundColor = value
                End Set
            End Property

            Public Property Border3DStyle() As System.Windows.Forms.Border3DStyle
                Get
                    Return mBorder3DStyle
                End Get
                Set(ByVal value As System.Windows.Forms.Border3DStyle)
                    mBorder3DStyle = value
                End Set
            End Property

            Public Property BorderSingle() As ButtonBorderStyle
                Get
                    Return mBorderSingle
                End Get
                Set(ByVal value As ButtonBorderStyle)
                    mBorderSingle = value
                End Set
            End Property

            Public Property BorderStyle() As System.Windows.Forms.BorderStyle
                Get
                    Return mBorderStyle
                End Get
                Set(ByVal value As System.Windows.Forms.BorderStyle)
                    mBorderStyle = value
                End Set
            End Property

            Public Property IgnoreKeys() As Boolean
                Get
                    Return mIgnoreKeys
                End Get
                Set(ByVal value As Boolean)
                    mIgnoreKeys = value
                End Set
            End Property

            Public Property RestrictWidth() As Integer
                Get
                    Return mRestrictWidth
                End Get
                Set(ByVal value As Integer)
                    mRestrictWidth = value
                End Set
            End Property

        End Class

#End Region

    End Class

#End Region

End Namespace
