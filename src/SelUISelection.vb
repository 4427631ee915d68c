''' <summary>
''' A named selection held as a collection of items. Add ignores Nothing and any item that Contains
''' reports as equal. Contains compares items through IsEqual, while Remove compares by reference,
''' so an equal but distinct object is kept by Remove.
''' </summary>
Public Class SelUISelection
    Inherits System.Collections.CollectionBase
    Implements ISelUISelection

#Region "private fields"
    Private mName As String
    Private mTag As Object
#End Region

#Region "Konstruktor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"
    ReadOnly Property Name() As String Implements ISelUISelection.Name
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' Zero-based, unlike the one-based indexers of the other collections here, so Item(0) is the
    ''' first item.
    ''' </summary>
    Default ReadOnly Property Item(ByVal pIndex As Integer) As ISelUISelectionItem
        Get
            Return DirectCast(MyBase.List(pIndex), ISelUISelectionItem)

        End Get
    End Property

    ReadOnly Property Tag() As Object Implements ISelUISelection.Tag
        Get
            Return mTag
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub Add(ByVal pSelectionItem As ISelUISelectionItem)
        If Not (pSelectionItem Is Nothing) AndAlso Not (Contains(pSelectionItem)) Then
            MyBase.List.Add(pSelectionItem)
        End If
    End Sub

    Public Function Contains(ByVal pSelectionItem As ISelUISelectionItem) As Boolean Implements ISelUISelection.Contains
        For Each lSelectionItem As ISelUISelectionItem In MyBase.List
            ' Each stored item's IsEqual is called with the argument, so equality is defined by
            ' the stored item's implementation.
            If lSelectionItem.IsEqual(pSelectionItem) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Removes only the first entry that is the same object as pSelectionItem. When there is no
    ''' such entry, the list is left unchanged.
    ''' </summary>
    Public Sub Remove(ByVal pSelectionItem As ISelUISelectionItem) Implements ISelUISelection.Remove
        For i As Integer = 0 To MyBase.Count - 1
            If MyBase.List(i) Is pSelectionItem Then
                MyBase.List.RemoveAt(i)
                Exit Sub
            End If
        Next
    End Sub

#End Region

End Class
