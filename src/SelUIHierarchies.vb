''' <summary>
''' A list of SelUIHierarchy objects with a one-based indexer over the zero-based base list.
''' AddListHierarchy appends the single shared flat-list entry.
''' </summary>
Friend Class SelUIHierarchies
    Inherits System.Collections.CollectionBase

#Region "constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    Public Sub Add(ByVal pHierarchy As SelUIHierarchy)
        MyBase.List.Add(pHierarchy)
    End Sub
#End Region

#Region "Properties"
    Default Public Property Item(ByVal pIndex As Integer) As SelUIHierarchy
        Get
            ' Item(1) reads List(0). An index of 0 or above Count throws
            ' ArgumentOutOfRangeException.
            Return DirectCast(MyBase.List(pIndex - 1), SelUIHierarchy)

        End Get
        Set(ByVal value As SelUIHierarchy)
            MyBase.List(pIndex - 1) = value
        End Set
    End Property
#End Region

#Region "public methods"
    Public Sub AddListHierarchy()
        MyBase.List.Add(SelUIHierarchy.ListHierarchy)
    End Sub
#End Region

End Class
