''' <summary>
''' SAP BI Selector SelSingleDropDown
''' </summary>
''' <remarks>
''' <para>
''' Allows to select a single value from the combobox
''' </para>
''' </remarks>
Public Class SelSingleDropDown
    Inherits SelDropDownBase

    Private pDisplayValues As API.ISelFullSelectedValues
    Private pSelections As API.ISelFullSelectedValues

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub pSelectionView_SelectedRowsChanged() Handles pSelectionView.SelectedRowsChanged
    End Sub

    Friend Overrides ReadOnly Property Selections() As API.ISelFullSelectedValues
        Get
            Dim selectedValue As API.ISelFullSelectedValue
            ' The chosen value is the Tag of the entry at index 1 of the view's selected rows.
            ' FillSelections then wraps it in a new one-element collection.
            selectedValue = pSelectionView.SelectedRows(1).Tag
            FillSelections(selectedValue)
            Return pSelections
        End Get
    End Property

    Friend Overrides Property DisplayValues() As API.ISelFullSelectedValues
        Get
            Return pDisplayValues
        End Get
        Set(ByVal Value As API.ISelFullSelectedValues)
            pDisplayValues = Value
            RefreshValues()
        End Set
    End Property

    Private Sub RefreshValues()
    End Sub

    Private Sub FillSelections(ByVal iValue As API.ISelFullSelectedValue)
        ' A Nothing value empties the existing collection instead of creating one, so Selections
        ' stays Nothing if it was never filled.
        If iValue Is Nothing Then
            If Not pSelections Is Nothing Then
                pSelections.Clear()
            End If
        Else
            pSelections = New API.SelSelectedValues("dummy")
            pSelections.Add(iValue)
        End If
    End Sub

End Class
