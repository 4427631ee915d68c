' A tree control built on TreeViewAdv that adds selection helpers and screen-reader support.
' Selection, collapse and expand each rebuild a spoken position message for the first selected
' node through UpdateAccessibilityInformation. That method stores the message in the control's
' Text and in the name of the selected accessible object, then raises a selection notification.
' TreeAccessibleObject returns the same Text as its Description, so both carry the latest message.
Imports com.sap.bi.et.Communication
Imports Syncfusion.Collections
Imports Syncfusion.Windows.Forms.Tools
Imports System.ComponentModel

''' <summary>
''' Summary of SelUICtrlTree.
''' </summary>
Partial Public Class SelUICtrlTree
    Inherits TreeViewAdv

    ''' <summary>
    ''' Redirects the usual ImageList name to the base StateImageList, so images assigned here land
    ''' in the state image list.
    ''' </summary>
    Public Shadows Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return MyBase.StateImageList
        End Get
        Set(ByVal value As System.Windows.Forms.ImageList)
            MyBase.StateImageList = value
        End Set
    End Property

    Public Sub SetNodeImageIndex(ByVal pTreeNode As TreeNodeAdv, ByVal pImageIndex As Integer)
        Dim lNodeStyle As TreeNodeAdvStyleInfo

        lNodeStyle = pTreeNode.NodeStyle
        ' Giving open, closed and childless states the same index keeps the node's icon fixed
        ' whatever its expansion state.
        lNodeStyle.OpenImgIndex = pImageIndex
        lNodeStyle.ClosedImgIndex = pImageIndex
        lNodeStyle.NoChildrenImgIndex = pImageIndex
    End Sub

    Public Sub SelectAllNodes()
        Me.SelectedNodes.Clear()
        ' Only top-level nodes are added; their descendants stay unselected.
        For Each lNode As TreeNodeAdv In Me.Nodes
            Me.SelectedNodes.Add(lNode)
        Next
    End Sub
    Public Sub SetSelectedNodes(ByVal pNodes As TreeNodeAdvCollection)
        Me.SelectedNodes.Clear()
        If pNodes Is Nothing OrElse pNodes.Count = 0 Then Exit Sub
        ' The first node becomes the primary SelectedNode. The rest are added with collection
        ' events suspended, and GetRange(1, Count - 1) yields an empty range when only one node is
        ' passed.
        SelectedNode = pNodes(0)
        Me.SelectedNodes.SuspendEvents()
        Me.SelectedNodes.AddRange(pNodes.GetRange(1, pNodes.Count - 1))
        Me.SelectedNodes.ResumeEvents(True)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Try
            ' A NullReferenceException thrown by the base handler is written to trace output and
            ' not rethrown, so the click is dropped instead of failing.
            MyBase.OnMouseDown(e)
        Catch nullEx As System.NullReferenceException
            Trace.WriteLine("Workaround for Synfusion Bug : Null Pointer detected")


        End Try
    End Sub

#Region "Methods to avoid multiple select, bad synfusion bug"

    ''' <summary>
    ''' 2 Sub that avoid multiple node selection and pb of small rectangle after multiselection
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    'deselect simulation
    Private Sub SelUICtrlTree_BeforeSelect(ByVal sender As Object, ByVal args As Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableSelectionEventArgs) Handles Me.BeforeSelect
        ' Every selection change first resets the selection to the Root node alone.
        Me.SelectedNodes.Clear()

        Me.SelectedNodes.Add(Me.Root)
    End Sub

#End Region


    Protected Overrides Sub OnBeforeSelect(ByVal e As Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableSelectionEventArgs)
        If (e.SelectedNodes IsNot Nothing) AndAlso (e.SelectedNodes.Count > 0) Then

            ' Uses the nodes about to be selected, so the message describes the new selection
            ' before the base call runs.
            UpdateAccessibilityInformation(e.SelectedNodes)

        End If

        MyBase.OnBeforeSelect(e)
    End Sub

    Protected Sub UpdateAccessibilityInformation(ByVal lNodes As SelectedNodesCollection)
        Dim lAccSelected As AccessibleObject = Nothing
        Dim lSelectedNode As TreeNodeAdv = Nothing

        If Not lNodes Is Nothing AndAlso lNodes.Count > 0 Then
            lSelectedNode = lNodes(0)
        End If

        Dim lAccTreeView As System.Windows.Forms.AccessibleObject = Me.AccessibilityObject
        If Not lAccTreeView Is Nothing Then
            lAccSelected = lAccTreeView.GetSelected
        End If

        ' Nodes with no Parent get no message, and the previous Text is left as it was.
        If ((Not lAccSelected Is Nothing) AndAlso (Not lSelectedNode Is Nothing) AndAlso (Not lSelectedNode.Parent Is Nothing)) Then
            Dim lSubMessage As String

            lSubMessage = ""
            If lSelectedNode.Nodes.Count > 0 Then
                If lSelectedNode.Expanded Then
                    lSubMessage = " " + BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "S07", "opened")
                Else
                    lSubMessage = " " + BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "S08", "closed")
                End If
            End If

            ' For an expanded node "Sales" at level 2 that is the third of five siblings and has
            ' children, the arguments are "2", "Sales", " opened", "3" and "5". The position is
            ' the one-based IndexOf within the parent's Nodes.
            Me.Text = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "S06", "level &1 &2&3 &4 of &5", lSelectedNode.Level.ToString, lSelectedNode.Text, lSubMessage, (lSelectedNode.Parent.Nodes.IndexOf(lSelectedNode) + 1).ToString, lSelectedNode.Parent.Nodes.Count.ToString())
            lAccSelected.Name = Me.Text
            ' A child ID of -1 signals the selection event on the tree's own accessible object.
            Me.AccessibilityNotifyClients(AccessibleEvents.Selection, -1)
        End If
    End Sub

    Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
        Return (New TreeAccessibleObject(Me))
    End Function

    Protected Overrides Sub OnAfterCollapse(ByVal e As Syncfusion.Windows.Forms.Tools.TreeViewAdvNodeEventArgs)
        If (Not SelectedNodes Is Nothing) AndAlso (SelectedNodes.Count > 0) Then
            UpdateAccessibilityInformation(SelectedNodes)
        End If
        MyBase.OnAfterCollapse(e)
    End Sub

    Protected Overrides Sub OnAfterExpand(ByVal e As Syncfusion.Windows.Forms.Tools.TreeViewAdvNodeEventArgs)
        If (Not SelectedNodes Is Nothing) AndAlso (SelectedNodes.Count > 0) Then
            UpdateAccessibilityInformation(SelectedNodes)
        End If
        MyBase.OnAfterExpand(e)
    End Sub

End Class

Public Class TreeAccessibleObject
    Inherits TreeViewAdvAcessibleObject

    ''' <summary>
    ''' Kept so Description can read the owner's current Text.
    ''' </summary>
    Private mOwner As SelUICtrlTree

    Public Sub New(ByVal iOwner As SelUICtrlTree)
        MyBase.New(iOwner)
        mOwner = iOwner
    End Sub

    Public Overrides ReadOnly Property Description() As String
        Get
            Return mOwner.Text
        End Get
    End Property

End Class
