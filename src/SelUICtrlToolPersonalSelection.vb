Imports com.sap.bi.et.common

Imports com.sap.bi.et.selector.api
Friend Class SelUICtrlToolPersonalSelection
    Inherits SelUICtrlToolBase

    Public Event SelectionItemDoubleClicked()
    Public Event HistoryInvalidated()
    Public Event FavoritesInvalidated()
    Public Event ChangeToNextTool(ByVal pDataType As SelUIToolType)

    Private WithEvents mView As SelUICtrlTreeView
    Private pNodes As SelUITreeNodes
    Private pAppendNodes As Boolean = False
    Private pParentNodeId As String = String.Empty
    Private pInitialLoad As Boolean
    Private pUpdateInQueue As Boolean = False
    Private pNoValuesInQueue As Boolean = False

    Private Delegate Sub delDisplayPersonalSelection()

    #Region " Properties "

    ''' <summary>
    ''' Der Controller des Tools
    ''' </summary>
    ''' <remarks>Typisierter Zugriff auf den Controller von SelUICtrlToolBase.</remarks>
    Public Property Controller() As SelUIToolPersonalSelectionController
        Get
            Return mController
        End Get
        Set(ByVal Value As SelUIToolPersonalSelectionController)
            MyBase.Controller = Value
        End Set
    End Property

    #End Region

    #Region "overwriddes"
    ''' <summary>
    '''     Aktualisiert die Daten über den Controller
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub UpdateData()
        mController.UpdateData()
    End Sub

    ''' <summary>
    ''' Non-leaf selected nodes are expanded first so their lazily loaded details are in the tree
    ''' before the selection is built.
    ''' </summary>
    Public Overrides Function GetCurrentSelection(ByRef eErrorValues As ISelFullSelectedValues) As SelUISelection
        Dim vNodes As New SelUITreeNodes
        Dim vSelectedNodes As SelUITreeNodes = mView.SelectedNodes
        Dim vNode As SelUITreeNode
        ' The non-leaf nodes are copied to their own list because expanding them can change
        ' mView.SelectedNodes while it is being enumerated.
        For Each vNode In vSelectedNodes
            If Not vNode.IsLeaf Then
                vNodes.Add(vNode)
            End If
        Next

        ' den einzelnen, archivierten Value Sets müsste man noch die Nodes hinzufügen, da sonst schon Selektionsliste wegen Tiefe gefüllt sein kann
        For Each vNode In vNodes
            mView.ExpandNode(vNode)
        Next

        ' The selection is read again because expanding with AutoSelectChildren can add the new
        ' children to it.
        vSelectedNodes = mView.SelectedNodes

        Return Controller.GetSelectionFromTreeNodes(vSelectedNodes)
    End Function

    Public ReadOnly Property UsedValueSets() As ISelPersonalValues
        Get
            Return Controller.UsedValueSets()
        End Get
    End Property

    ''' <summary>
    ''' Event des Controllers nach Laden der Favoriten
    ''' </summary>
    ''' <param name="pTreeNodes"></param>
    ''' <remarks></remarks>
    Private Sub mController_FavoritesLoaded(ByVal pTreeNodes As SelUITreeNodes)
        Dim vDelegate As New delDisplayPersonalSelection(AddressOf DisplayPersonalSelection)
        pNodes = pTreeNodes
        ' Favorites and history replace the tree, so any stale parent id is cleared.
        pAppendNodes = False
        pParentNodeId = String.Empty
        ' Invoke needs a created handle. Without one, the nodes are parked and the HandleCreated
        ' handler shows them later.
        If Me.IsHandleCreated Then
            Me.Invoke(vDelegate)
        Else
            pUpdateInQueue = True
        End If
    End Sub

    Private Sub mController_FavoritesViewChanged()
        RaiseEvent FavoritesInvalidated()
    End Sub
    Private Sub mController_HistoryViewChanged()
        RaiseEvent HistoryInvalidated()
    End Sub

    ''' <summary>
    ''' Event des Controllers nach Laden der Historie
    ''' </summary>
    ''' <param name="pTreeNodes"></param>
    ''' <remarks></remarks>
    Private Sub mController_HistoryLoaded(ByVal pTreeNodes As SelUITreeNodes)
        Dim vDelegate As New delDisplayPersonalSelection(AddressOf DisplayPersonalSelection)
        pNodes = pTreeNodes
        pAppendNodes = False
        pParentNodeId = String.Empty
        If Me.IsHandleCreated Then
            Me.Invoke(vDelegate)
        Else
            pUpdateInQueue = True
        End If
    End Sub

    ''' <summary>
    ''' Event des Controllers nach Öffnen eines ValueSets
    ''' </summary>
    ''' <param name="pTreeNodes">TreeNodes, die an das Control übergeben werden zur Anzeige der Details</param>
    ''' <param name="iParentNodeId">Die Id des TreeNodes, für den die Details geholt wurden</param>
    ''' <remarks>Es handelt sich um ein Lazy Loading, d.h. die Details werden erst geholt, wenn das Value Set in der Historie geholt wird</remarks>
    Private Sub mController_ValueSetDetailsLoaded(ByVal pTreeNodes As SelUITreeNodes, ByVal iParentNodeId As String)
        Dim vDelegate As New delDisplayPersonalSelection(AddressOf DisplayPersonalSelection)
        pNodes = pTreeNodes
        ' Details are appended under the node with iParentNodeId instead of replacing the whole
        ' tree.
        pAppendNodes = True
        pParentNodeId = iParentNodeId
        If Me.IsHandleCreated Then
            Me.Invoke(vDelegate)
        Else
            pUpdateInQueue = True
        End If
    End Sub

    ''' <summary>
    ''' Event des Controllers, wenn keine Favoriten für Initialisierung geholt wurden
    ''' </summary>
    ''' <param name="pDataType">Divers Informaitonen im Enum SelUIToolType</param>
    ''' <remarks></remarks>
    Private Sub mController_NoPersonalValuesLoaded(ByVal pDataType As SelUIToolType)
        ' As with the nodes, a report before the handle exists waits for the HandleCreated handler.
        If Me.IsHandleCreated Then
            Me.Invoke(New EventHandler(AddressOf OnNoPersonalValuesLoaded))
        Else
            pNoValuesInQueue = True
        End If
    End Sub

    Private Sub mView_SelectedNodesChanged() Handles mView.SelectedNodesChanged
        UpdateToolbar()
    End Sub

    Private Sub mView_NodeExpandedWithoutChildren(ByVal pNode As SelUITreeNode) Handles mView.NodeExpandedWithoutChildren
        'Prüfen, ob z.B. Value Set schon geholt wurde.
        Controller.GetPersonalSelectionDetails(pNode)
    End Sub

    Private Sub mView_NodeDoubleClicked() Handles mView.NodeDoubleClicked
        RaiseEvent SelectionItemDoubleClicked()
    End Sub

    ''' <summary>
    ''' Moving nodes to the right is reported the same way as a double click.
    ''' </summary>
    Private Sub mView_NodesMovedToRight() Handles mView.NodesMovedToRight
        RaiseEvent SelectionItemDoubleClicked()
    End Sub

    Protected Overrides Sub InitFromController()
        ' The delete button is shown only for favorites. UpdateToolbar and the click handler check
        ' the tool type again.
        If Controller.Tool.ToolType = SelUIToolType.Favorites Then
            lblPersonalSelections.Text = SELTexts.FavoriteSelections
            tbiDelete.Visible = True
        Else
            lblPersonalSelections.Text = SELTexts.RecentSelections
            tbiDelete.Visible = False
        End If

        InitViewControl()
        tbiDelete.Tooltip = SELTexts.DeleteFavorites
        tbiDelete.ImageList = BExSharedImageList.SmallImageList
        tbiDelete.ImageIndex = 144
        ' The button stays disabled until a non-leaf node is selected.
        tbiDelete.Enabled = False
    End Sub

    ''' <summary>
    ''' handlers für die Controller-Events aktivieren, die vom Investor aufgerufen werden sollen
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitControllerEventHandlers()
        ' Base handlers are attached before the tool-specific ones.
        MyBase.InitControllerEventHandlers()
        AddHandler Controller.FavoritesLoaded, AddressOf mController_FavoritesLoaded
        AddHandler Controller.FavoritesViewChanged, AddressOf mController_FavoritesViewChanged
        AddHandler Controller.HistoryLoaded, AddressOf mController_HistoryLoaded
        AddHandler Controller.HistoryViewChanged, AddressOf mController_HistoryViewChanged
        AddHandler Controller.ValueSetDetailsLoaded, AddressOf mController_ValueSetDetailsLoaded
        AddHandler Controller.NoPersonalValuesLoaded, AddressOf mController_NoPersonalValuesLoaded
    End Sub

    Protected Overrides Sub OnDisplayModeChanged()
        mView.ChangeDisplayMode(Controller.DisplayMode)
    End Sub
#End Region

    Private Sub InitViewControl()
        mView = New SelUICtrlTreeView()
        mView.AllowMultiSelection = Controller.AllowMultiSelection
        mView.AutoSelectChildren = True
        mView.Dock = DockStyle.Fill

        pnlViewContainer.Controls.Add(mView)
        ' This marks the first load so an empty result can hand over to the next tool.
        pInitialLoad = True
    End Sub


    #Region " Create View "

    ''' <summary>
    ''' Behandelt Event des Controllers, wenn keine Favoriten für Initialisierung geholt wurden
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnNoPersonalValuesLoaded(ByVal iSender As Object, ByVal iEvents As System.EventArgs)

        ' pInitialLoad is set only in InitViewControl and cleared here, so only the first empty
        ' load switches tools. Later empty reloads leave the panel in place.
        If pInitialLoad Then
            ' this is not an MSG-reload => jump to the next tool
            RaiseEvent ChangeToNextTool(SelUIToolType.SingleValues)

            pInitialLoad = False
        End If
    End Sub

    Private pInDisplayFavoritesOrHistory As Boolean

    Private Sub DisplayPersonalSelection()
        ' This guards against re-entry. A nested call while DisplayNodes runs is dropped, not
        ' queued.
        If Not pInDisplayFavoritesOrHistory Then
            pInDisplayFavoritesOrHistory = True
            mView.DisplayNodes(pNodes, pAppendNodes, pParentNodeId)
            pInDisplayFavoritesOrHistory = False
        End If
    End Sub

    Private Sub UpdateToolbar()
        If tbiDelete.Visible AndAlso Controller.Tool.ToolType = SelUIToolType.Favorites Then
            ' Only the node at index 1 is checked. The button is enabled only when that node is
            ' not a leaf.
            tbiDelete.Enabled = (mView.SelectedNodes IsNot Nothing AndAlso mView.SelectedNodes.Count > 0 AndAlso Not mView.SelectedNodes(1).IsLeaf)
        End If
    End Sub

    #End Region
    Public Sub New()

        ' Dieser Aufruf ist für den Windows-Formular-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub tbiDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbiDelete.Click
        If Controller.Tool.ToolType = SelUIToolType.Favorites Then
            Controller.DeleteFavorite(mView.SelectedNodes)
        End If
    End Sub

    Private Sub mView_ItemsDragDropped() Handles mView.ItemsDragDropped
        OnItemsDragDropped()
    End Sub

    ''' <summary>
    ''' Nodes that arrived before the window handle existed are shown here. Only the last set stored
    ''' in pNodes is shown, because each load overwrites it.
    ''' A report of no personal values that came before the handle is handled here too.
    ''' </summary>
    Private Sub SelUICtrlToolPersonalSelection_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        Threading.Thread.Sleep(1000)
        If pUpdateInQueue Then
            DisplayPersonalSelection()
            pUpdateInQueue = False
        End If
        If pNoValuesInQueue Then
            pNoValuesInQueue = False
            OnNoPersonalValuesLoaded(Me, EventArgs.Empty)
        End If
    End Sub


End Class
