''' <summary>
''' A list of key/text values with a one-based indexer over the zero-based base list.
''' </summary>
Friend Class SelUIKeyTextValueList
    Inherits System.Collections.CollectionBase


#Region "public constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    Public Sub Add(ByVal pValue As ISelUIKeyTextValue)
        MyBase.List.Add(pValue)
    End Sub
#End Region

#Region "Properties"
    Default Public Property Item(ByVal pIndex As Integer) As SelUIKeyTextValue
        Get
            ' Item(1) reads List(0). The stored object is cast to SelUIKeyTextValue, not just to
            ' the interface.
            Item = CType(List(pIndex - 1), SelUIKeyTextValue)
        End Get
        Set(ByVal Value As SelUIKeyTextValue)
            List(pIndex - 1) = Value
        End Set
    End Property
#End Region

#Region "public methods"
    Public Sub Clear()
        List.Clear()
    End Sub
#End Region

End Class
