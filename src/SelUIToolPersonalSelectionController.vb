' Loads personal selection values (favorites, history, and the children of a favorite value set)
' as tree nodes, and reports each result to the view through events.
' GetDataReadParamsForCurrentState picks the data type from the tool type. GetData then dispatches
' to GetFavorites, GetHistory or GetValueSetDetails, and NotifyUIWithDataIfNeeded raises the
' loaded event that matches the same read parameters. Expanding a value-set node goes through
' GetPersonalSelectionDetails, which runs a FetchData on a separate thread with the node as
' parent. The delete methods remove entries from the value source's collections and from
' UsedValueSets before raising view-changed events, and mTreeValues carries the last GetData
' result to OnThreadFinished.
Imports com.sap.bi.et.selector.api

''' <summary>
''' Sub class of SelUIToolControllerBase.
''' Implements the specialized instructions of loading tree nodes for a personal selection tree.
''' </summary>
''' <remarks>personal selection tree nodes can be fetched from Favorites or History</remarks>
Friend Class SelUIToolPersonalSelectionController
    Inherits SelUIToolControllerBase

    ''' <summary>
    ''' Value sets picked through GetSelectionFromTreeNodes, held at most once per Key; the delete
    ''' methods drop a key here when its favorite or history entry goes away.
    ''' </summary>
    Private mUsedValueSets As ISelPersonalValues
    ''' <summary>
    ''' Result of the most recent GetData, read afterwards by OnThreadFinished to decide whether
    ''' anything was loaded.
    ''' </summary>
    Private mTreeValues As SelUITreeNodes
    'events is defined for the following data types.
    Public Event HistoryLoaded(ByVal pTreeNodes As SelUITreeNodes)
    Public Event FavoritesLoaded(ByVal pTreeNodes As SelUITreeNodes)
    Public Event FavoritesViewChanged()
    Public Event HistoryViewChanged()
    ''' <summary>
    ''' The parent NodeID tells the view which expanded node the children belong under.
    ''' </summary>
    Public Event ValueSetDetailsLoaded(ByVal pTreeNodes As SelUITreeNodes, ByVal pParentNodeId As String)
    ''' <summary>
    ''' Carries the tool type so the view knows whether favorites or history came back empty.
    ''' </summary>
    Public Event NoPersonalValuesLoaded(ByVal pDataType As SelUIToolType)

    ''' <summary>
    ''' mUsedValueSets starts as an empty collection, so Contains checks elsewhere never meet
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal pTool As SelUITool, ByVal pContext As ISelContext)
        MyBase.New(pTool, pContext)
        'avoid duplicates of results
        mUsedValueSets = New SelPersonalValues("dummy")
    End Sub

    Public ReadOnly Property UsedValueSets() As ISelPersonalValues
        Get
            Return mUsedValueSets
        End Get
    End Property

    ''' <summary>
    ''' Each selected node's personal value is unwrapped from Node.Tag and then SelectionItem.Tag.
    ''' Only value sets (LowFlag = Selection) are deleted: first in the value source with user scope
    ''' "U" and the ValueSetId, then from the Favourites cache, UsedValueSets, History and
    ''' HierHistory under the same key. Other selected nodes are skipped without notice.
    ''' </summary>
    Public Sub DeleteFavorite(ByVal pSelectedNodes As SelUITreeNodes)
        Dim lStyle As ISelPersonalValue
        Dim lFavoritesViewChanged As Boolean = False
        Dim lHistoryViewChanged As Boolean = False
        Dim lHistoryStyle As ISelPersonalValue
        Dim lHierHistoryStyle As ISelPersonalValue
        If Not pSelectedNodes Is Nothing AndAlso pSelectedNodes.Count <> 0 Then
            For Each lNode As ISelUITreeNode In pSelectedNodes
                ' Both casts throw InvalidCastException if a node was not built by CreateTreeNodes
                ' with a selection item carrying a personal value.
                lStyle = CType(CType(lNode.Tag, SelUISelectionItem).Tag, ISelPersonalValue)
                If Me.IsValueSet(lStyle) Then 'only Value Sets can be deleted
                    mContext.ValueSource.DeleteFavourites(mContext.SelectionObject, Nothing, "U", lStyle.ValueSetId)
                    mContext.ValueSource.Favourites.Remove(lStyle.Key)
                    lFavoritesViewChanged = True
                    If mUsedValueSets.Contains(lStyle.Key) Then
                        mUsedValueSets.Remove(lStyle.Key)
                    End If
                    ' History stays Nothing until it has been loaded, so the guard is needed
                    ' before Contains.
                    If (Not mContext.ValueSource.History Is Nothing AndAlso mContext.ValueSource.History.Contains(lStyle.Key)) Then
                        lHistoryStyle = mContext.ValueSource.History(lStyle.Key)
                        mContext.ValueSource.History.Remove(lHistoryStyle.Key)
                        lHistoryViewChanged = True
                    End If
                    If (Not mContext.ValueSource.HierHistory Is Nothing AndAlso mContext.ValueSource.HierHistory.Contains(lStyle.Key)) Then
                        lHierHistoryStyle = mContext.ValueSource.HierHistory(lStyle.Key)
                        mContext.ValueSource.HierHistory.Remove(lHierHistoryStyle.Key)
                        lHistoryViewChanged = True
                    End If
                End If
            Next
            ' The history flag can only be set inside a value-set deletion, which also sets the
            ' favorites flag, so nesting the history event here loses nothing.
            If lFavoritesViewChanged Then
                RaiseEvent FavoritesViewChanged()
                If lHistoryViewChanged Then
                    RaiseEvent HistoryViewChanged()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike DeleteFavorite, this removes any selected entry regardless of LowFlag, makes no value
    ''' source delete call, and checks both flat and hierarchy history because the node may come
    ''' from either.
    ''' </summary>
    Public Sub DeleteHistory(ByVal pSelectedNodes As SelUITreeNodes)
        Dim lStyle As ISelPersonalValue
        Dim lViewChanged As Boolean = False
        If Not pSelectedNodes Is Nothing AndAlso pSelectedNodes.Count <> 0 Then
            For Each lNode As ISelUITreeNode In pSelectedNodes
                lStyle = CType(CType(lNode.Tag, SelUISelectionItem).Tag, ISelPersonalValue)
                ' Only a removal from History or HierHistory counts as a view change. Dropping a key from
                ' mUsedValueSets alone raises no event.
                If mContext.ValueSource.History IsNot Nothing AndAlso mContext.ValueSource.History.Contains(lStyle.Key) Then
                    mContext.ValueSource.History.Remove(lStyle.Key)
                    lViewChanged = True
                End If
                If mContext.ValueSource.HierHistory IsNot Nothing AndAlso mContext.ValueSource.HierHistory.Contains(lStyle.Key) Then
                    mContext.ValueSource.HierHistory.Remove(lStyle.Key)
                    lViewChanged = True
                End If
                If mUsedValueSets.Contains(lStyle.Key) Then
                    mUsedValueSets.Remove(lStyle.Key)
                End If
            Next
            If lViewChanged Then
                RaiseEvent HistoryViewChanged()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Starts a background load of a value set's children. Only a node whose personal value is a
    ''' value set is expanded, and the result arrives later through ValueSetDetailsLoaded.
    ''' </summary>
    Public Sub GetPersonalSelectionDetails(ByVal iNode As SelUITreeNode)

        ' OrElse is required: GetPersonalValue returns Nothing for a Nothing node, and reading
        ' LowFlag on it would throw.
        If iNode Is Nothing OrElse Me.GetPersonalValue(iNode).LowFlag <> SELTPersValFlag.Selection Then
            Return
        End If

        Dim lExecutable As ISelThreadExecutable
        lExecutable = New FetchData(Me, iNode)
        SelUIThreadController.ExecuteInSeparateThread(lExecutable, False)

    End Sub

    ''' <summary>
    ''' The chosen personal values become selection items tagged with full selected values, as the
    ''' dialog's selection holds them. A chosen value set adds no item of its own (its expanded
    ''' children are chosen with it) but is remembered in UsedValueSets.
    ''' </summary>
    Public Function GetSelectionFromTreeNodes(ByVal pNodes As SelUITreeNodes) As SelUISelection
        Dim lResult As New SelUISelection
        Dim lHierarchy As ISelHierarchy = Nothing
        ' lHierarchy stays Nothing without an active hierarchy, and the conversion then builds a
        ' flat selected value.
        If mContext.SelectionObject.IsHierarchyActive Then lHierarchy = mContext.SelectionObject.ActiveHierarchy
        For Each lNode As SelUITreeNode In pNodes
            Dim lPersValue As ISelPersonalValue = GetPersonalValue(lNode)
            ' A value set adds no item of its own; if only value sets are passed, the result is an
            ' empty selection. pNodes itself must not be Nothing, or the For Each throws.
            If IsValueSet(lPersValue) Then
                RememberUsedValueSet(lPersValue)
            Else
                Dim lSelection As ISelFullSelectedValue = SELConvert.ToSelectedValue(lPersValue, mContext.SelectionObject, lHierarchy, mContext.SelectionObject.IsCompoundCharacteristic, mContext.SelectionObject.UseConcatenatedValue)
                lResult.Add(SelUIUtil.ToSelectionItem(lSelection, mContext.SelectionObject.UseConcatenatedValue, mContext.SelectionObject.IsCompoundCharacteristic))
            End If
        Next lNode
        Return lResult
    End Function

    'implements the abstract method from the super class
    Protected Overrides Sub CreateFromContext()
    End Sub

    ''' <summary>
    ''' The value source is asked to load favorites only when the cache is missing or flagged
    ''' invalid. Otherwise the cached Favourites are turned into nodes directly, so DeleteFavorite's
    ''' removals from that cache show up without a reload.
    ''' </summary>
    Private Function GetFavorites(ByVal pReadParams As SelUIPersSelReadParams) As SelUITreeNodes

        If (mContext.ValueSource.Favourites Is Nothing OrElse Not mContext.ValueSource.Favourites.ValidValues) Then
            mContext.ValueSource.LoadFavourites(mContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.Favorites, mContext), "U")
        End If

        Return Me.CreateTreeNodes(mContext.ValueSource.Favourites)
    End Function

    ''' <summary>
    ''' Returns Nothing when the selection object disallows history or the value source reports
    ''' NotSupported for the relevant kind. For any support state other than Supported, the default
    ''' value source is used instead. For example, with a hierarchy active and SupportsHierHistory
    ''' neither Supported nor NotSupported, history is read from SelUIUtil.DefaultValueSource().
    ''' </summary>
    Private Function GetHistory(ByVal pReadParams As SelUIPersSelReadParams) As SelUITreeNodes
        'Check if the object and the value source supports the history
        If mContext.SelectionObject.IsHierarchyActive Then
            ' Or evaluates both sides, so the support state is read even when AllowHistory is
            ' False.
            If Not mContext.SelectionObject.AllowHistory Or mContext.ValueSource.SupportsHierHistory = SELTSupport.NotSupported Then
                Return Nothing
            End If
        Else
            If Not mContext.SelectionObject.AllowHistory Or mContext.ValueSource.SupportsHistory = SELTSupport.NotSupported Then
                Return Nothing
            End If
        End If
        'In case of hierarchies, Return only the history for the active hierarchy
        Dim lValueSource As ISelGetMetaData
        Dim lHistory As ISelPersonalValues
        If mContext.SelectionObject.IsHierarchyActive Then
            If mContext.ValueSource.SupportsHierHistory = SELTSupport.Supported Then
                lValueSource = mContext.ValueSource
            Else
                lValueSource = SelUIUtil.DefaultValueSource()
            End If
            ' Hierarchy history is loaded only once per value source and then reused, so later
            ' calls see DeleteHistory's removals.
            If lValueSource.HierHistory Is Nothing Then
                lValueSource.LoadHierHistory(mContext.SelectionObject,
                  mContext.SelectionObject.ActiveHierarchy, SelUIUtil.GetFilterConditions(SelUIToolType.History, mContext))
            End If
            lHistory = lValueSource.HierHistory
        Else
            If mContext.ValueSource.SupportsHistory = SELTSupport.Supported Then
                lValueSource = mContext.ValueSource
            Else
                lValueSource = SelUIUtil.DefaultValueSource()
            End If
            ' Flat history is reloaded on every call, passing the contains-pattern setting along
            ' with the filter conditions.
            lValueSource.LoadHistory(mContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, mContext), mContext.AllowContainsPattern)
            lHistory = lValueSource.History
        End If

        ' CreateTreeNodes turns a Nothing collection into an empty node list.
        Return CreateTreeNodes(lHistory)
    End Function
    ''' <summary>
    ''' The children are fetched with the value set's ValueSetId and parented to the expanded node's
    ''' NodeID, so ValueSetDetailsLoaded can attach them under it.
    ''' </summary>
    Private Function GetValueSetDetails(ByVal pReadParams As SelUIPersSelReadParams) As SelUITreeNodes
        Dim lValueSet As ISelPersonalValue = Me.GetPersonalValue(pReadParams.ParentNode)
        Dim lDetails As ISelPersonalValues = Me.mContext.ValueSource.LoadFavouriteChildren(mContext.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, mContext), lValueSet.ValueSetId)
        Return CreateTreeNodes(lDetails, pReadParams.ParentNode.NodeID)
    End Function

    Private Function GetPersonalValue(ByVal pNode As SelUITreeNode) As ISelPersonalValue
        If (pNode Is Nothing) Then
            Return Nothing
        Else
            Dim lSelItem As SelUISelectionItem = CType(pNode.Tag, SelUISelectionItem)
            Return CType(lSelItem.Tag, ISelPersonalValue)
        End If
    End Function
    ''' <summary>
    ''' Converts each personal value to a selection item and wraps it in a tree node. Items whose
    ''' conversion yields Nothing are dropped and use up no ID. With a Nothing collection lCount
    ''' stays 0 and the loop runs 0 To -1, giving an empty list.
    ''' </summary>
    Private Function CreateTreeNodes(ByVal pPersValues As ISelPersonalValues, Optional ByVal pParentID As String = "") As SelUITreeNodes
        Dim lPersValues As ISelPersonalValues = pPersValues
        Dim lNodes As New SelUITreeNodes()
        Dim lCount As Integer
        Dim lItem As ISelPersonalValue
        Dim lNewSelItem As SelUISelectionItem
        ' A Static local in an instance method keeps its value between calls per controller. For
        ' example, a first call with three convertible values yields IDs "1", "2" and "3", and the
        ' next call starts at "4", so IDs stay unique across favorites, history and expansions.
        Static sNodeID As Integer = 1
        Dim lNodeID As String
        Dim lParentID As String
        Dim lIsLeafNode As Boolean
        If (Not lPersValues Is Nothing) Then
            lCount = lPersValues.Count
        End If
        'Now create the Tree Nodes
        For lItemCount As Integer = 0 To lCount - 1
            lItem = lPersValues.Item(lItemCount)
            lNewSelItem = SelUIUtil.ToSelectionItem(lItem, mContext.SelectionObject.IsCompoundCharacteristic, mContext.SelectionObject.UseConcatenatedValue, mContext.ExecutionMode)
            If Not lNewSelItem Is Nothing Then
                lNodeID = sNodeID.ToString()
                lParentID = pParentID
                ' Value sets become non-leaf nodes so the view can expand them; every other value
                ' is a leaf.
                lIsLeafNode = Not (lItem.LowFlag = SELTPersValFlag.Selection)
                lNodes.Add(New SelUITreeNode(lNewSelItem, lNodeID, lParentID, lIsLeafNode))
                sNodeID = sNodeID + 1
            End If
        Next
        Return (lNodes)
    End Function

    ''' <summary>
    ''' Favorites with a ParentNode set is the combination that both GetData and
    ''' NotifyUIWithDataIfNeeded treat as a value-set expansion.
    ''' </summary>
    Private Function GetDataReadParamsForPersonalSelectionDetailsRead(ByVal lParent As SelUITreeNode) As SelUIDataReadParams
        Dim lReadParams As New SelUIDataReadParams
        lReadParams.DataType = SelUIDataType.Favorites
        lReadParams.PersSelReadParams = New SelUIPersSelReadParams
        lReadParams.PersSelReadParams.ParentNode = lParent
        Return lReadParams
    End Function

    ''' <summary>
    ''' Keyed on Key, so picking the same value set twice keeps a single entry; values that are not
    ''' value sets are ignored.
    ''' </summary>
    Private Sub RememberUsedValueSet(ByVal pPersonalValue As ISelPersonalValue)
        If (Me.IsValueSet(pPersonalValue)) Then
            If Not mUsedValueSets.Contains(pPersonalValue.Key) Then
                'avoid duplicates of results
                mUsedValueSets.Add(pPersonalValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A value set is identified solely by LowFlag = Selection; a Nothing argument throws here.
    ''' </summary>
    Private Function IsValueSet(ByVal pPersonalValue As ISelPersonalValue) As Boolean
        Return pPersonalValue.LowFlag = SELTPersValFlag.Selection
    End Function

    ''' <summary>
    ''' Runs after the base handling. Because mTreeValues holds whatever was read last, an expanded
    ''' value set with no children also raises NoPersonalValuesLoaded, reported with the tool type.
    ''' </summary>
    Protected Overrides Sub OnThreadFinished()
        MyBase.OnThreadFinished()
        If Me.mTreeValues Is Nothing OrElse Me.mTreeValues.Count < 1 Then
            'there are no personal values to display; typically happens when
            'favorites are empty or there is no history
            RaiseEvent NoPersonalValuesLoaded(Me.mTool.ToolType)
        End If
    End Sub

    Protected Overrides Sub NotifyUIWithDataIfNeeded(ByVal lCacheEntry As SelUICacheEntry, ByVal lIsNewEntry As Boolean)
        'We never notify the from the cache because personal values are not cached but refreshed any time and therefore always new cache entries
        If lIsNewEntry Then
            'the appropriate controller event is fired; the view in turn reacts upon that.
            If lCacheEntry.DataReadParams.DataType = SelUIDataType.Favorites Then
                ' The parent node separates the top level of favorites from an expansion,
                ' mirroring the branch in GetData.
                If (lCacheEntry.DataReadParams.PersSelReadParams.ParentNode Is Nothing) Then
                    RaiseEvent FavoritesLoaded(lCacheEntry.TreeDataResult)
                Else
                    'within thread it was a favorites tree node expansion
                    RaiseEvent ValueSetDetailsLoaded(lCacheEntry.TreeDataResult, lCacheEntry.DataReadParams.PersSelReadParams.ParentNode.NodeID)
                End If
            ElseIf lCacheEntry.DataReadParams.DataType = SelUIDataType.History Then
                RaiseEvent HistoryLoaded(lCacheEntry.TreeDataResult)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the read parameters and their tree result in a new cache entry. A data type other than
    ''' History or Favorites leaves TreeDataResult unset, and mTreeValues then records that empty
    ''' result.
    ''' </summary>
    Protected Overrides Function GetData(ByVal pDataReadParams As SelUIDataReadParams) As SelUICacheEntry
        Dim lCacheEntry As New SelUICacheEntry
        lCacheEntry.DataReadParams = pDataReadParams

        Select Case pDataReadParams.DataType
            Case SelUIDataType.History
                lCacheEntry.TreeDataResult = GetHistory(pDataReadParams.PersSelReadParams)
            Case SelUIDataType.Favorites
                If (pDataReadParams.PersSelReadParams.ParentNode Is Nothing) Then
                    'first level of favorites
                    lCacheEntry.TreeDataResult = GetFavorites(pDataReadParams.PersSelReadParams)
                Else
                    'details of favorites
                    lCacheEntry.TreeDataResult = GetValueSetDetails(pDataReadParams.PersSelReadParams)
                End If
        End Select
        'to find out whether there are personal values when the thread finished
        mTreeValues = lCacheEntry.TreeDataResult
        Return lCacheEntry
    End Function

    ''' <summary>
    ''' Tool types other than Favorites and History leave DataType at its default and
    ''' PersSelReadParams as Nothing. The two handled cases start with no parent node, so favorites
    ''' are read from the top level.
    ''' </summary>
    Protected Overrides Function GetDataReadParamsForCurrentState() As SelUIDataReadParams
        'retrieve the read parameters for the data in the current state
        Dim lReadParams As New SelUIDataReadParams
        With lReadParams
            Select Case mTool.ToolType
                Case SelUIToolType.Favorites
                    .DataType = SelUIDataType.Favorites
                    .PersSelReadParams = New SelUIPersSelReadParams()
                Case SelUIToolType.History
                    .DataType = SelUIDataType.History
                    .PersSelReadParams = New SelUIPersSelReadParams
            End Select
        End With
        Return lReadParams
    End Function

    ''' <summary>
    ''' Only delegates to the base implementation; FetchData calls it on its controller from the
    ''' worker thread.
    ''' </summary>
    Protected Overrides Sub GetDataAndNotifyUIIfNeeded(ByVal pReadParams As SelUIDataReadParams)
        MyBase.GetDataAndNotifyUIIfNeeded(pReadParams)
    End Sub

    ''' <summary>
    ''' Carries the controller and the node to expand into the worker thread, where Execute builds
    ''' details read parameters for that node and loads them.
    ''' </summary>
    Private Class FetchData
        Implements ISelThreadExecutable
        Private pController As SelUIToolPersonalSelectionController
        Private pParentNode As SelUITreeNode

        Public Sub New(ByVal iController As SelUIToolPersonalSelectionController, ByVal iParentNode As SelUITreeNode)
            pController = iController
            pParentNode = iParentNode
        End Sub
        Public Sub Execute() Implements ISelThreadExecutable.Execute
            ' Thread.ResetAbort cancels the pending abort, so the ThreadAbortException is not
            ' raised again when the Catch block ends.
            Try
                'Lets fetch the real data values in the thread
                Dim lReadParams As SelUIDataReadParams = pController.GetDataReadParamsForPersonalSelectionDetailsRead(pParentNode)
                pController.GetDataAndNotifyUIIfNeeded(lReadParams)
            Catch ex As System.Threading.ThreadAbortException
                'in this case the data is discarded and no notification is needed
                System.Threading.Thread.ResetAbort()
            End Try
        End Sub
    End Class

End Class
