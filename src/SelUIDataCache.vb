''' <summary>
''' Caches the tree-node or table-row result of a read in a hashtable, keyed by a string that
''' SelUIDataReadParams builds from its data type, date and one sub-parameter object. Each
''' sub-parameter class builds its own colon-separated key fragment. Add stores only the first entry
''' for a given key, Item looks entries up by the same key, and Clear empties the cache.
''' </summary>
Friend Class SelUICacheEntry
    Public DataReadParams As SelUIDataReadParams
    Public TreeDataResult As SelUITreeNodes
    Public TableDataResult As SelUITableRows
End Class

Friend Class SelUIDataCache

    ''' <summary>
    ''' Maps the string from SelUIDataReadParams.HashKey to its SelUICacheEntry.
    ''' </summary>
    Private mHashTable As Hashtable

    Public Sub New()
        mHashTable = New Hashtable
    End Sub

    ''' <summary>
    ''' The first entry for a key is kept and any later one with the same key is ignored, so an
    ''' older entry stays until Clear is called.
    ''' </summary>
    Public Sub Add(ByVal pEntry As SelUICacheEntry)
        If Not mHashTable.ContainsKey(pEntry.DataReadParams.HashKey) Then
            mHashTable.Add(pEntry.DataReadParams.HashKey, pEntry)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal pDataReadParams As SelUIDataReadParams) As SelUICacheEntry
        Get
            ' Hashtable returns Nothing for an absent key, so a cache miss yields Nothing rather
            ' than an exception.
            Return CType(mHashTable(pDataReadParams.HashKey), SelUICacheEntry)
        End Get
    End Property

    Public Sub Clear()
        mHashTable.Clear()
    End Sub

End Class

Friend Class SelUIValuesReadParams
    Public OnlyAuthorizedValues As Boolean
    Public Function HashKey() As String
        ' Concatenating the Boolean gives "True" or "False".
        Return String.Empty & OnlyAuthorizedValues
    End Function
End Class

Friend Class SelUISearchReadParams
    Public SearchConditions As api.ISelHierSelectionConditions
    Public SearchHierarchy As SelUIHierarchy
    Public Function HashKey() As String
        ' Each condition adds Key, ParentNodeId and PresentationFormat, each followed by a colon,
        ' and the hierarchy name comes last. For example, one condition K, P, F on hierarchy H
        ' gives "K:P:F:H".
        Dim lHashKey As String = String.Empty
        If Not SearchConditions Is Nothing Then
            For Each lCondition As api.ISelHierSelectionCondition In SearchConditions
                lHashKey += lCondition.Key & ":" & lCondition.ParentNodeId & ":" & lCondition.PresentationFormat & ":"
            Next
        End If
        lHashKey += SearchHierarchy.Name
        Return lHashKey
    End Function
End Class

Friend Class SelUINodesReadParams
    Public Hierarchy As SelUIHierarchy
    Public ParentNode As SelUITreeNode
    Public Function HashKey() As String
        ' Version and DateTo are appended only when they are non-blank. For example, TechName T,
        ' Version 2, no DateTo and parent node N give "T:2:N".
        Dim lHashKey As String = Hierarchy.FullHierarchy.TechName
        If Not Hierarchy.FullHierarchy.Version Is Nothing AndAlso Trim(Hierarchy.FullHierarchy.Version).Length > 0 Then
            lHashKey += ":" & Hierarchy.FullHierarchy.Version
        End If
        If Not Hierarchy.FullHierarchy.DateTo Is Nothing AndAlso Trim(Hierarchy.FullHierarchy.DateTo).Length > 0 Then
            lHashKey += ":" & Hierarchy.FullHierarchy.DateTo
        End If
        If Not ParentNode Is Nothing Then
            lHashKey += ":" & ParentNode.NodeID
        End If
        Return lHashKey
    End Function
End Class

Friend Class SelUIVariablesReadParams
    Public VarType As api.SELTVariableType
    Public VarSelType As api.SELTParameterSelection
    Public Function HashKey() As String
        Return VarType.ToString & ":" & VarSelType.ToString
    End Function
End Class

Friend Class SelUIPersSelReadParams
    Public ParentNode As SelUITreeNode
    Public Function HashKey() As String
        ' A missing parent node gives an empty fragment.
        If Not ParentNode Is Nothing Then
            Return ParentNode.NodeID
        Else
            Return String.Empty
        End If
    End Function
End Class

Friend Class SelUIDataReadParams
    Public DataType As SelUIDataType
    Public SearchReadParams As SelUISearchReadParams
    Public ValuesReadParams As SelUIValuesReadParams
    Public NodesReadParams As SelUINodesReadParams
    Public VariablesReadParams As SelUIVariablesReadParams
    Public PersSelReadParams As SelUIPersSelReadParams
    ''' <summary>
    ''' The date is part of the key, so the same read on a different date gets its own entry.
    ''' </summary>
    Public [Date] As DateTime
    Public Function HashKey() As String
        ' Only the first non-null parameter object contributes, in the order Values, Search,
        ' Nodes, Variables, PersSel, and the key is DataType:fragment:Date.
        If Not ValuesReadParams Is Nothing Then
            Return DataType.ToString + ":" & ValuesReadParams.HashKey & ":" & [Date].ToString
        ElseIf Not SearchReadParams Is Nothing Then
            Return DataType.ToString + ":" & SearchReadParams.HashKey & ":" & [Date].ToString
        ElseIf Not NodesReadParams Is Nothing Then
            Return DataType.ToString + ":" & NodesReadParams.HashKey & ":" & [Date].ToString
        ElseIf Not VariablesReadParams Is Nothing Then
            Return DataType.ToString + ":" & VariablesReadParams.HashKey & ":" & [Date].ToString
        ElseIf Not PersSelReadParams Is Nothing Then
            Return DataType.ToString + ":" & PersSelReadParams.HashKey & ":" & [Date].ToString
        Else
            Return String.Empty
        End If
    End Function
End Class
