Option Explicit On
Option Strict On

' Stand-in for the host program's shared UI assembly com.sap.bi.et.common: the toolbar control
' BExControls.BExXPToolbar that holds the BarItems, and BExSharedImageList.SmallImageList, whose
' images here are blank 16 x 16 placeholders for every index the files use (0 to 297).

Imports Syncfusion.Windows.Forms.Tools.XPMenus

Namespace com.sap.bi.et.common

    ''' <summary>
    ''' The program's shared small images.
    ''' </summary>
    Public NotInheritable Class BExSharedImageList

        ''' <summary>
        ''' The highest image index that the files use.
        ''' </summary>
        Private Const cLastImageIndex As Integer = 297
        Private Const cImageSize As Integer = 16

        Private Shared ReadOnly mLock As New Object()
        Private Shared mSmallImageList As ImageList

        Private Sub New()
        End Sub

        ''' <summary>
        ''' 16 x 16 images; each index from 0 to 297 holds a blank (transparent) placeholder.
        ''' </summary>
        Public Shared ReadOnly Property SmallImageList() As ImageList
            Get
                SyncLock mLock
                    If mSmallImageList Is Nothing Then
                        Dim lList As New ImageList()
                        lList.ColorDepth = ColorDepth.Depth32Bit
                        lList.ImageSize = New Size(cImageSize, cImageSize)
                        For lIndex As Integer = 0 To cLastImageIndex
                            lList.Images.Add(New Bitmap(cImageSize, cImageSize))
                        Next
                        mSmallImageList = lList
                    End If
                    Return mSmallImageList
                End SyncLock
            End Get
        End Property

    End Class

End Namespace

Namespace com.sap.bi.et.common.BExControls

    ''' <summary>
    ''' A toolbar of BarItems, placed where its Location says (it docks nowhere). Items are shown
    ''' in order with a separator before each index in SeparatorIndices; an item's Shortcut clicks
    ''' it while a control of the toolbar's form has the focus and the toolbar is shown.
    ''' </summary>
    Public Class BExXPToolbar
        Inherits ToolStrip

#Region "Members"

        Private Shared ReadOnly mShownToolbars As New List(Of BExXPToolbar)
        Private Shared mShortcutFilter As ShortcutMessageFilter

        Private ReadOnly mItems As New BarItemCollection()
        Private ReadOnly mSeparatorIndices As New SeparatorIndexCollection()
        Private mBackgroundColor As Syncfusion.Drawing.BrushInfo
        Private mBar As Bar
        Private mStyle As Syncfusion.Windows.Forms.VisualStyle

#End Region

#Region "Construction"

        Public Sub New()
            MyBase.New()
            Dock = DockStyle.None
            AutoSize = False
            GripStyle = ToolStripGripStyle.Hidden
            CanOverflow = False
            RenderMode = ToolStripRenderMode.System
            AddHandler mItems.Changed, AddressOf OnItemsChanged
            AddHandler mSeparatorIndices.Changed, AddressOf OnItemsChanged
        End Sub

#End Region

#Region "Properties"

        Public Shadows ReadOnly Property Items() As BarItemCollection
            Get
                Return mItems
            End Get
        End Property

        Public ReadOnly Property SeparatorIndices() As SeparatorIndexCollection
            Get
                Return mSeparatorIndices
            End Get
        End Property

        Public Property BackgroundColor() As Syncfusion.Drawing.BrushInfo
            Get
                Return mBackgroundColor
            End Get
            Set(ByVal value As Syncfusion.Drawing.BrushInfo)
                mBackgroundColor = value
            End Set
        End Property

        Public Property Bar() As Bar
            Get
                Return mBar
            End Get
            Set(ByVal value As Bar)
                mBar = value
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

#End Region

#Region "Items"

        Private Sub OnItemsChanged(ByVal sender As Object, ByVal e As EventArgs)
            SuspendLayout()
            mSeparatorIndices.BuildItems(mItems, MyBase.Items, False)
            ResumeLayout()
        End Sub

#End Region

#Region "Shortcuts"

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            SyncLock mShownToolbars
                mShownToolbars.Add(Me)
                If mShortcutFilter Is Nothing Then
                    mShortcutFilter = New ShortcutMessageFilter()
                    Application.AddMessageFilter(mShortcutFilter)
                End If
            End SyncLock
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            SyncLock mShownToolbars
                mShownToolbars.Remove(Me)
            End SyncLock
            MyBase.OnHandleDestroyed(e)
        End Sub

        ''' <summary>
        ''' Clicks the first shown, enabled item whose Shortcut is pKeys.
        ''' </summary>
        Private Function ProcessShortcut(ByVal pKeys As Keys) As Boolean
            If Not Visible OrElse Not Enabled Then Return False
            For Each lItem As BarItem In mItems
                If lItem.ProcessShortcut(pKeys) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Passes each key press to the toolbars of the form whose control has the focus.
        ''' </summary>
        Private Class ShortcutMessageFilter
            Implements IMessageFilter

            Private Const cWM_KEYDOWN As Integer = &H100
            Private Const cWM_SYSKEYDOWN As Integer = &H104

            Public Function PreFilterMessage(ByRef pMessage As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                If pMessage.Msg <> cWM_KEYDOWN AndAlso pMessage.Msg <> cWM_SYSKEYDOWN Then Return False
                Dim lKeys As Keys = CType(CInt(pMessage.WParam.ToInt64() And &HFFFF), Keys) Or Control.ModifierKeys
                Dim lTarget As Control = Control.FromChildHandle(pMessage.HWnd)
                If lTarget Is Nothing Then Return False
                Dim lForm As Form = lTarget.FindForm()
                If lForm Is Nothing Then Return False

                Dim lToolbars As BExXPToolbar()
                SyncLock mShownToolbars
                    lToolbars = mShownToolbars.ToArray()
                End SyncLock
                For Each lToolbar As BExXPToolbar In lToolbars
                    If lToolbar.FindForm() Is lForm AndAlso lToolbar.ProcessShortcut(lKeys) Then
                        Return True
                    End If
                Next
                Return False
            End Function

        End Class

#End Region

    End Class

End Namespace
