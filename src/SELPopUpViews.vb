' Defines shared view descriptors, enumerations and interface contracts for a selection dialog.
' SelUIView bundles a view kind, caption and search flag, and SelUIViews stores such views in a
' collection indexed from 1. The remaining enums and interfaces describe selection items,
' selection sets, tree nodes, table rows and columns, drop-down pop-ups and executable work, and
' carry no logic of their own.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports BExSharedImageList
Imports BExSelectorDialog.basecontrols
Imports Com.Sap.Bi.Et.Sharedui.Seltools


#Region "SelUIView"
''' <summary>
''' Immutable descriptor: all three fields are assigned only in the constructor and exposed through
''' read-only properties, so a view cannot change after it is created.
''' </summary>
Friend Class SelUIView

    Public ReadOnly Property ViewType() As SelUIViewType
        Get
            Return mViewType
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return mCaption
        End Get
    End Property

    Public ReadOnly Property SupportsSearch() As Boolean
        Get
            Return mSupportsSearch
        End Get
    End Property

    ''' <summary>
    ''' Returning the caption lets Windows Forms list controls that display items through ToString
    ''' show the view's caption directly.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mCaption
    End Function


#Region "Member variables"
    Private mViewType As SelUIViewType
    Private mCaption As String
    Private mSupportsSearch As Boolean
#End Region

#Region "Constructor"
    Sub New(ByVal pViewType As SelUIViewType, ByVal pCaption As String, ByVal pSupportsSearch As Boolean)
        mViewType = pViewType
        mCaption = pCaption
        mSupportsSearch = pSupportsSearch
    End Sub
#End Region

End Class
#End Region

''' <summary>
''' Members take Integer values from 0 in declaration order, so inserting a member shifts the
''' numeric value of every later one.
''' </summary>
Friend Enum SelUIViewType
    FixValues
    AutoValues
    Variables
    Calendar
    CustomRange
End Enum


Friend Enum SelUIToolType
    SingleValues 'Auswahl von Einzelwerten
    ValueRanges 'Auswahl von Werteintervallen
    Favorites 'Auswahl von Favoriten
    History ' Auswahl von History
    Variables ' Auswahl von Auftragsvariabeln
End Enum

#Region "SelUIViews"
''' <summary>
''' Typed wrapper over CollectionBase; Add performs no duplicate check, so the same view can be
''' stored more than once.
''' </summary>
Friend Class SelUIViews
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal pView As SelUIView)
        List.Add(pView)
    End Sub

    Public Function Contains(ByVal pView As SelUIView) As Boolean
        ' A Nothing argument is answered False without scanning the list.
        If pView Is Nothing Then Return False

        Dim lView As SelUIView
        ' Comparison is by reference through Is, so a different SelUIView with the same type,
        ' caption and search flag is not found.
        For Each lView In List
            If lView Is pView Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' The index is 1-based: Item(1) reads list element 0 and Item(Count) reads the last; Item(0)
    ''' becomes -1 and the underlying list throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal pIndex As Integer) As SelUIView
        Get
            Return CType(List.Item(pIndex - 1), SelUIView)
        End Get
        Set(ByVal value As SelUIView)
            List.Item(pIndex - 1) = value
        End Set
    End Property
End Class
#End Region

Friend Enum AttributeType
    ValueKey
    ValueText
    NodeKey
    NodeText
    CompoundKey
    CompoundText
    AttrKey
    AttrText
End Enum

Friend Enum SELUIVariableType
    None
    FlatVariables
    HierNodeVariables
    HierarchyVariables
    TextVariables
    FormulaVariables
End Enum

Public Enum SelUISelectionType
    FixValue ' ein einzelwert
    FixValueRange ' ein Wertebereich
    FixParentNode ' Wert eines Knotens der allerdings kein Blatt ist - sog. inner node
    FixLeafNode ' Wert eines Knotens - Blatt im Hierarchiebaum
    VariableValue ' Wert einer Variablen
    VariableRange  ' ein Bereich einer Auftragsvariablen
    VariableNode ' ein Variable im Rahmen einer Hierarchie
    Compound ' Ein Compound Attribute für mehrfachselektion  - nur bei Nichtkeyfigures
End Enum

#Region "ISelUISelectionItem"
''' <summary>
''' Contract for one entry in a selection; IsExcluded and HasOffset are its only writable
''' properties, and Clone returns a new item of the same interface.
''' </summary>
Public Interface ISelUISelectionItem

    ReadOnly Property SelectionType() As SelUISelectionType
    ReadOnly Property OperatorType() As Com.Sap.Bi.Et.Selector.Api.SELTOperatorType
    ReadOnly Property Text() As String
    ReadOnly Property Key() As String
    ReadOnly Property Tag() As Object
    Property IsExcluded() As Boolean
    Property HasOffset() As Boolean

    Function IsEqual(ByVal iOther As ISelUISelectionItem) As Boolean
    Function Clone() As ISelUISelectionItem
End Interface
#End Region

#Region "ISelUISelection"
''' <summary>
''' Inheriting ICollection gives implementers Count, CopyTo and enumeration alongside the Contains
''' and Remove members declared here.
''' </summary>
Public Interface ISelUISelection
    Inherits ICollection

    ReadOnly Property Name() As String
    ReadOnly Property Tag() As Object

    Function Contains(ByVal iSelectionItem As ISelUISelectionItem) As Boolean
    Sub Remove(ByVal iSelectionItem As ISelUISelectionItem)
End Interface
#End Region

Friend Enum SelUIStatusType
    Loading
    NoValues
End Enum

#Region "ISelUITreeNode"
Friend Interface ISelUITreeNode
    ReadOnly Property NodeID() As String
    ReadOnly Property ParentID() As String
    ReadOnly Property Value() As ISelUIKeyTextValue
    ReadOnly Property Tag() As Object
    ReadOnly Property IsLeaf() As Boolean
    ReadOnly Property ImageIndex() As Integer
End Interface
#End Region

#Region "ISelUIKeyTextValue"
Friend Interface ISelUIKeyTextValue
    ReadOnly Property Key() As String
    ReadOnly Property Text() As String
End Interface
#End Region

Friend Enum SelUIKeyTextValueType
    FixValue
    FixNode
    VariableValue
    VariableNode
    AutoValue
    AutoNode
    StatusValue
    FixLeafNode
End Enum

Friend Enum SelUIDataType
    Values
    Nodes
    AutoValues
    AutoNodes
    Variables
    History
    Favorites
    SearchResults
End Enum

Friend Enum SelUIDisplayMode
    [Default]
    Text
    Key
    TextKey
    KeyText
End Enum

Friend Enum SelUIItemMove
    Up
    Down
    Top
    Bottom
End Enum

#Region "ISelUITableRow"
Friend Interface ISelUITableRow
    ReadOnly Property ValueType() As SelUIKeyTextValueType
    ReadOnly Property Value() As ISelUIKeyTextValue
    ReadOnly Property AttributeValues() As SelUIKeyTextValueList
    ReadOnly Property Tag() As Object
End Interface
#End Region


#Region "ISelUITableColumn"
Friend Interface ISelUITableColumn
    ReadOnly Property Key() As String
    ReadOnly Property Text() As String
End Interface
#End Region


#Region "ISelDropDownPopUp"
''' <summary>
''' Context is writable while Selections is read-only, so callers set the context and then read the
''' selected values back.
''' </summary>
Friend Interface ISelDropDownPopUp
    Property Context() As Api.SelContext
    ReadOnly Property Selections() As Api.ISelFullSelectedValues
End Interface
#End Region


#Region "ISelThreadExecutable"
''' <summary>
''' Execute takes no arguments and returns nothing, so any input or result must live in the
''' implementing object's own state.
''' </summary>
Friend Interface ISelThreadExecutable
    Sub Execute()
End Interface
#End Region
