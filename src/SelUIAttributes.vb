''' <summary>
''' Keeps SelUIAttribute objects in insertion order, with a one-based indexer and a Contains check
''' that compares references.
''' </summary>
Friend Class SelUIAttributes
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overloads Sub Add(ByVal iAttribute As SelUIAttribute)
        Me.List.Add(iAttribute)
    End Sub

#Region "Methoden und Eigenschaften, die von Collectionbase geerbt werden und überschrieben werden"

    'Default Item Property
    Default Public Property Item(ByVal iIndex As Integer) As SelUIAttribute
        Get
            ' The index is one-based, so Item(3) reads the third attribute, at list position 2.
            Return CType(Me.List.Item((iIndex - 1)), SelUIAttribute)
        End Get
        Set(ByVal Value As SelUIAttribute)
            Me.List.Item((iIndex - 1)) = Value
        End Set
    End Property

    Public Function Contains(ByVal iAttribute As SelUIAttribute) As Boolean

        If iAttribute Is Nothing Then
            Return False
        End If

        Dim lAttribute As SelUIAttribute
        ' Matching uses Is, so a different object with the same caption and type is not found.
        For Each lAttribute In Me.List
            If lAttribute Is iAttribute Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region
End Class
