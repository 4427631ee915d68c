Option Strict On
Option Explicit On

''' <summary>
''' A node of a hierarchy with its texts. Children holds the nodes below it once they are loaded.
''' </summary>
Public Class SelHierNodeValue
    Implements ISelHierNodeValue, ISelTexts

#Region "Member fields"
    Private mTechName As String
    Private mNodeKey As String
    Private mParentKey As String
    Private mChildren As New SelHierNodeValues
#End Region

    ''' <param name="iTechName">The node's name (for a leaf, the value).</param>
    ''' <param name="iNodeKey">Identifies the node within its hierarchy.</param>
    ''' <param name="iParentKey">NodeKey of the parent; empty for a root.</param>
    Public Sub New(ByVal iTechName As String, ByVal iNodeKey As String, ByVal iParentKey As String)
        mTechName = iTechName
        mNodeKey = iNodeKey
        mParentKey = iParentKey
    End Sub

    Public ReadOnly Property TechName() As String Implements ISelHierNodeValue.TechName
        Get
            Return mTechName
        End Get
    End Property

    Public ReadOnly Property NodeKey() As String Implements ISelHierNodeValue.NodeKey
        Get
            Return mNodeKey
        End Get
    End Property

    Public ReadOnly Property ParentKey() As String Implements ISelHierNodeValue.ParentKey
        Get
            Return mParentKey
        End Get
    End Property

    ''' <summary>True when nodes hang below this one, loaded or not.</summary>
    Public Property HasChildren As Boolean Implements ISelHierNodeValue.HasChildren

    Public ReadOnly Property Children() As ISelHierNodeValues Implements ISelHierNodeValue.Children
        Get
            Return mChildren
        End Get
    End Property

    Public Property DisplayText As String Implements ISelTexts.DisplayText
    Public Property ShortText As String Implements ISelTexts.ShortText
    Public Property MediumText As String Implements ISelTexts.MediumText
    Public Property LongText As String Implements ISelTexts.LongText

End Class

''' <summary>
''' Nodes of one level, zero-based.
''' </summary>
Public Class SelHierNodeValues
    Implements ISelHierNodeValues

    Private mNodes As New List(Of ISelHierNodeValue)

    Public ReadOnly Property Count() As Integer Implements ISelHierNodeValues.Count
        Get
            Return mNodes.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelHierNodeValue Implements ISelHierNodeValues.Item
        Get
            Return mNodes(iIndex)
        End Get
    End Property

    Public Sub Add(ByVal iNode As ISelHierNodeValue)
        mNodes.Add(iNode)
    End Sub

    Public Sub Clear()
        mNodes.Clear()
    End Sub

End Class
