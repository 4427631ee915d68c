Option Explicit On
Option Strict On

' Stand-in for the outside toolbar item family (namespace XPMenus): BarItem, ParentBarItem, Bar,
' BarStyle, ParentBarItemStyle and the item and separator lists. Written from what the dialogs and
' tool controls in src need. A BarItem shows itself as a System.Windows.Forms ToolStrip item in the
' toolbar (com.sap.bi.et.common.BExControls.BExXPToolbar) or drop-down that holds it.

Imports System.Collections.ObjectModel

Namespace Syncfusion.Windows.Forms.Tools.XPMenus

#Region "Enumerations"

    ''' <summary>
    ''' Options of a bar. 81 is Visible, RotateWhenVertical and AllowQuickCustomizing together.
    ''' </summary>
    <Flags()> _
    Public Enum BarStyle
        Visible = 1
        RotateWhenVertical = 16
        AllowQuickCustomizing = 64
    End Enum

    Public Enum ParentBarItemStyle
        XP = 0
    End Enum

#End Region

#Region "Bar"

    ''' <summary>
    ''' The description of a toolbar: its name and options.
    ''' </summary>
    Public Class Bar

        Private ReadOnly mBarName As String
        Private ReadOnly mBarStyle As BarStyle

        ''' <summary>
        ''' pOwner, pOption1 and pOption2 are Nothing at every call and are not used.
        ''' </summary>
        Public Sub New(ByVal pOwner As Object, ByVal pBarName As String, ByVal pBarStyle As BarStyle, ByVal pOption1 As Object, ByVal pOption2 As Object)
            MyBase.New()
            mBarName = pBarName
            mBarStyle = pBarStyle
        End Sub

    End Class

#End Region

#Region "Lists"

    ''' <summary>
    ''' A collection that tells its holder of each change, so that the holder rebuilds its view.
    ''' </summary>
    Public Class NotifyingCollection(Of T)
        Inherits Collection(Of T)

        Friend Event Changed As EventHandler

        Public Sub AddRange(ByVal pItems As IEnumerable(Of T))
            For Each lItem As T In pItems
                Add(lItem)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal pIndex As Integer, ByVal pItem As T)
            MyBase.InsertItem(pIndex, pItem)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal pIndex As Integer)
            MyBase.RemoveItem(pIndex)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal pIndex As Integer, ByVal pItem As T)
            MyBase.SetItem(pIndex, pItem)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' The items of a toolbar or of a ParentBarItem.
    ''' </summary>
    Public Class BarItemCollection
        Inherits NotifyingCollection(Of BarItem)
    End Class

    ''' <summary>
    ''' Item indexes with a separator before them. Indexes past the last item draw nothing.
    ''' </summary>
    Public Class SeparatorIndexCollection
        Inherits NotifyingCollection(Of Integer)

        ''' <summary>
        ''' Fills pTarget with the shown items of pItems, with the separators before them.
        ''' </summary>
        Friend Sub BuildItems(ByVal pItems As BarItemCollection, ByVal pTarget As ToolStripItemCollection, ByVal pInDropDown As Boolean)
            pTarget.Clear()
            For lIndex As Integer = 0 To pItems.Count - 1
                If Contains(lIndex) Then
                    pTarget.Add(New ToolStripSeparator())
                End If
                pTarget.Add(pItems(lIndex).GetToolStripItem(pInDropDown))
            Next
        End Sub

    End Class

#End Region

#Region "Items"

    ''' <summary>
    ''' A toolbar button or drop-down entry. It keeps the state the forms set (the getters return
    ''' the set values, also while its toolbar is not shown) and raises Click when it is clicked or
    ''' its Shortcut is pressed in its toolbar's form.
    ''' </summary>
    Public Class BarItem
        Inherits System.ComponentModel.Component

        Private mText As String = String.Empty
        Private mTooltip As String = String.Empty
        Private mChecked As Boolean
        Private mEnabled As Boolean = True
        Private mVisible As Boolean = True
        Private mShortcut As Shortcut = Shortcut.None
        Private mImageList As ImageList
        Private mImageIndex As Integer = -1
        Private mCategoryIndex As Integer = -1
        Private mID As String = String.Empty
        Private mToolStripItem As ToolStripItem

        Public Event Click As EventHandler

#Region "Properties"

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                ApplyState()
            End Set
        End Property

        Public Property Tooltip() As String
            Get
                Return mTooltip
            End Get
            Set(ByVal value As String)
                mTooltip = value
                ApplyState()
            End Set
        End Property

        Public Property Checked() As Boolean
            Get
                Return mChecked
            End Get
            Set(ByVal value As Boolean)
                mChecked = value
                ApplyState()
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                ApplyState()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
                ApplyState()
            End Set
        End Property

        ''' <summary>
        ''' The key that clicks the item while its toolbar's form has the focus.
        ''' </summary>
        Public Property Shortcut() As Shortcut
            Get
                Return mShortcut
            End Get
            Set(ByVal value As Shortcut)
                mShortcut = value
            End Set
        End Property

        Public Property ImageList() As ImageList
            Get
                Return mImageList
            End Get
            Set(ByVal value As ImageList)
                mImageList = value
                ApplyState()
            End Set
        End Property

        ''' <summary>
        ''' Index into ImageList; -1 or an index outside the list shows no image.
        ''' </summary>
        Public Property ImageIndex() As Integer
            Get
                Return mImageIndex
            End Get
            Set(ByVal value As Integer)
                mImageIndex = value
                ApplyState()
            End Set
        End Property

        Public Property CategoryIndex() As Integer
            Get
                Return mCategoryIndex
            End Get
            Set(ByVal value As Integer)
                mCategoryIndex = value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return mID
            End Get
            Set(ByVal value As String)
                mID = value
            End Set
        End Property

#End Region

#Region "Behaviour"

        Protected Overridable Sub OnClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>
        ''' Clicks the item when its Shortcut is pKeys and it is visible and enabled.
        ''' </summary>
        Friend Overridable Function ProcessShortcut(ByVal pKeys As Keys) As Boolean
            If mShortcut = Shortcut.None OrElse CType(mShortcut, Keys) <> pKeys OrElse Not mVisible OrElse Not mEnabled Then
                Return False
            End If
            OnClick(EventArgs.Empty)
            Return True
        End Function

        ''' <summary>
        ''' The ToolStrip item that shows this item: a button in a toolbar, a menu entry in a
        ''' drop-down.
        ''' </summary>
        Friend Function GetToolStripItem(ByVal pInDropDown As Boolean) As ToolStripItem
            If mToolStripItem Is Nothing OrElse (TypeOf mToolStripItem Is ToolStripMenuItem) <> pInDropDown Then
                If mToolStripItem IsNot Nothing Then
                    RemoveHandler mToolStripItem.Click, AddressOf mToolStripItem_Click
                    mToolStripItem.Dispose()
                End If
                mToolStripItem = CreateToolStripItem(pInDropDown)
                ' A split button reports its button part through ButtonClick; its Click also
                ' comes from the arrow.
                If Not TypeOf mToolStripItem Is ToolStripSplitButton Then
                    AddHandler mToolStripItem.Click, AddressOf mToolStripItem_Click
                End If
            End If
            ApplyState()
            Return mToolStripItem
        End Function

        Friend Overridable Function CreateToolStripItem(ByVal pInDropDown As Boolean) As ToolStripItem
            If pInDropDown Then
                Return New ToolStripMenuItem()
            End If
            Return New ToolStripButton()
        End Function

        Friend ReadOnly Property ShownItem() As ToolStripItem
            Get
                Return mToolStripItem
            End Get
        End Property

        ''' <summary>
        ''' Shows the kept state on the ToolStrip item, if there is one yet.
        ''' </summary>
        Protected Sub ApplyState()
            If mToolStripItem Is Nothing Then Return
            mToolStripItem.Text = mText
            mToolStripItem.ToolTipText = mTooltip
            mToolStripItem.AccessibleName = If(String.IsNullOrEmpty(mTooltip), mText, mTooltip)
            mToolStripItem.Enabled = mEnabled
            mToolStripItem.Available = mVisible
            If mImageList IsNot Nothing AndAlso mImageIndex >= 0 AndAlso mImageIndex < mImageList.Images.Count Then
                mToolStripItem.Image = mImageList.Images(mImageIndex)
            Else
                mToolStripItem.Image = Nothing
            End If
            If TypeOf mToolStripItem Is ToolStripMenuItem Then
                DirectCast(mToolStripItem, ToolStripMenuItem).Checked = mChecked
            ElseIf TypeOf mToolStripItem Is ToolStripButton Then
                DirectCast(mToolStripItem, ToolStripButton).Checked = mChecked
            End If
        End Sub

        Private Sub mToolStripItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            OnClick(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing AndAlso mToolStripItem IsNot Nothing Then
                RemoveHandler mToolStripItem.Click, AddressOf mToolStripItem_Click
                mToolStripItem.Dispose()
                mToolStripItem = Nothing
            End If
            MyBase.Dispose(pDisposing)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A button with a drop-down of BarItems: clicking the button raises its own Click, the arrow
    ''' opens Items (with separators before SeparatorIndices). Items may be filled after the item
    ''' is placed in its toolbar.
    ''' </summary>
    Public Class ParentBarItem
        Inherits BarItem

        Private ReadOnly mItems As New BarItemCollection()
        Private ReadOnly mSeparatorIndices As New SeparatorIndexCollection()
        Private mParentStyle As ParentBarItemStyle
        Private mStyle As Syncfusion.Windows.Forms.VisualStyle

        Public Sub New()
            MyBase.New()
            AddHandler mItems.Changed, AddressOf OnItemsChanged
            AddHandler mSeparatorIndices.Changed, AddressOf OnItemsChanged
        End Sub

        Public ReadOnly Property Items() As BarItemCollection
            Get
                Return mItems
            End Get
        End Property

        Public ReadOnly Property SeparatorIndices() As SeparatorIndexCollection
            Get
                Return mSeparatorIndices
            End Get
        End Property

        Public Property ParentStyle() As ParentBarItemStyle
            Get
                Return mParentStyle
            End Get
            Set(ByVal value As ParentBarItemStyle)
                mParentStyle = value
            End Set
        End Property

        Public Property Style() As Syncfusion.Windows.Forms.VisualStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As Syncfusion.Windows.Forms.VisualStyle)
                mStyle = value
            End Set
        End Property

        ''' <summary>
        ''' Its own Shortcut clicks it; so do those of its entries.
        ''' </summary>
        Friend Overrides Function ProcessShortcut(ByVal pKeys As Keys) As Boolean
            If MyBase.ProcessShortcut(pKeys) Then Return True
            If Not Visible OrElse Not Enabled Then Return False
            For Each lItem As BarItem In mItems
                If lItem.ProcessShortcut(pKeys) Then Return True
            Next
            Return False
        End Function

        Friend Overrides Function CreateToolStripItem(ByVal pInDropDown As Boolean) As ToolStripItem
            Dim lItem As ToolStripDropDownItem
            If pInDropDown Then
                lItem = New ToolStripMenuItem()
            Else
                Dim lButton As New ToolStripSplitButton()
                AddHandler lButton.ButtonClick, AddressOf SplitButton_ButtonClick
                lItem = lButton
            End If
            AddHandler lItem.DropDownOpening, AddressOf DropDown_Opening
            BuildDropDown(lItem)
            Return lItem
        End Function

        Private Sub BuildDropDown(ByVal pItem As ToolStripDropDownItem)
            mSeparatorIndices.BuildItems(mItems, pItem.DropDownItems, True)
        End Sub

        Private Sub OnItemsChanged(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf ShownItem Is ToolStripDropDownItem Then
                BuildDropDown(DirectCast(ShownItem, ToolStripDropDownItem))
            End If
        End Sub

        ''' <summary>
        ''' The entries' state may have changed since the drop-down was built.
        ''' </summary>
        Private Sub DropDown_Opening(ByVal sender As Object, ByVal e As EventArgs)
            BuildDropDown(DirectCast(sender, ToolStripDropDownItem))
        End Sub

        Private Sub SplitButton_ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            OnClick(e)
        End Sub

    End Class

#End Region

End Namespace
