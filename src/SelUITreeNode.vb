'****************************************************************************************************************************

'* Class SelUITreeNode   : Impl' of ISelUITreeNode
'* and Collection of SelUITreeNode
'*
'****************************************************************************************************************************

Friend Class SelUITreeNode
    Implements ISelUITreeNode

#Region "Members"
    ''' <summary>
    ''' Keys that place the node in a tree under its parent. The loading placeholder leaves both as
    ''' Nothing.
    ''' </summary>
    Private mNodeID As String
    Private mParentID As String
    ''' <summary>
    ''' Object the node was built from: the hierarchy node or the selection item.
    ''' </summary>
    Private mTag As Object
    Private mValue As SelUIKeyTextValue
    Private mIsLeaf As Boolean
    Private mImageIndex As Integer

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Leaf status follows HasChildren, and leaves and inner nodes get two different fixed image
    ''' indices. The key is the technical name and the text is the ISelTexts display text, so the
    ''' node must also implement ISelTexts or the cast fails.
    ''' </summary>
    Public Sub New(ByVal pNode As com.sap.bi.et.selector.api.ISelHierNodeValue)
        mTag = pNode
        mIsLeaf = Not pNode.HasChildren
        If mIsLeaf Then
            mImageIndex = 120
        Else
            mImageIndex = 116
        End If
        mNodeID = pNode.NodeKey
        mParentID = pNode.ParentKey
        mValue = New SelUIKeyTextValue(pNode.TechName, CType(pNode, com.sap.bi.et.selector.api.ISelTexts).DisplayText)
    End Sub

    ''' <summary>
    ''' The caller supplies the IDs and leaf status; the image index comes from the selection item
    ''' via SelUIGlobal.
    ''' </summary>
    Public Sub New(ByVal pSelItem As ISelUISelectionItem, ByVal pNodeID As String, ByVal pParentID As String, _
                   ByVal pIsLeaf As Boolean)
        mTag = pSelItem
        mIsLeaf = pIsLeaf
        mImageIndex = SelUIGlobal.GetImageIndexFromSelType(pSelItem)
        mNodeID = pNodeID
        mParentID = pParentID
        mValue = New SelUIKeyTextValue(pSelItem.Key, pSelItem.Text)
    End Sub

    Public Sub New()

        ' Placeholder shown while values load. Key and text are both the loading text, with no tag
        ' or IDs set and the image index left at zero.
        mValue = New SelUIKeyTextValue(com.sap.bi.et.selector.api.SELTexts.LoadingValues, _
                                       com.sap.bi.et.selector.api.SELTexts.LoadingValues)
    End Sub

#End Region


#Region "ISelUITreeNode"

    Public ReadOnly Property ImageIndex() As Integer Implements ISelUITreeNode.ImageIndex
        Get
            Return mImageIndex
        End Get
    End Property

    Public ReadOnly Property IsLeaf() As Boolean Implements ISelUITreeNode.IsLeaf
        Get
            Return mIsLeaf
        End Get
    End Property

    Public ReadOnly Property NodeID() As String Implements ISelUITreeNode.NodeID
        Get
            Return mNodeID
        End Get
    End Property

    Public ReadOnly Property ParentID() As String Implements ISelUITreeNode.ParentID
        Get
            Return mParentID
        End Get
    End Property

    Public ReadOnly Property Tag() As Object Implements ISelUITreeNode.Tag
        Get
            Return mTag
        End Get
    End Property

    Public ReadOnly Property Value() As ISelUIKeyTextValue Implements ISelUITreeNode.Value
        Get
            Return mValue
        End Get
    End Property

#End Region

End Class

'****************************************************************************************************************************

'* Class SelUITreeNodes
'*
'****************************************************************************************************************************
Friend Class SelUITreeNodes
    Inherits CollectionBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the node it was given, so a caller can add it and use it in one expression.
    ''' </summary>
    Public Function Add(ByVal pTreeNode As ISelUITreeNode) As ISelUITreeNode
        List.Add(pTreeNode)
        Return pTreeNode
    End Function

    ''' <summary>
    ''' 1-based index: Item(1) reads List(0), so an index of 0 or above Count is out of range for
    ''' the underlying list.
    ''' </summary>
    Default Public Property Item(ByVal pIndex As Integer) As ISelUITreeNode
        Get
            Return CType(List(pIndex - 1), ISelUITreeNode)
        End Get
        Set(ByVal Value As ISelUITreeNode)
            List(pIndex - 1) = Value
        End Set
    End Property
End Class
