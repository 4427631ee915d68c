''' <summary>
''' Shows a set of selectable values as a checked list and returns the checked ones as a new
''' selection collection. Assigning DisplayValues rebuilds the list and wraps each value in an entry
''' that keeps the original value object. Reading Selections collects the Value of every checked
''' entry, so callers get back the same objects they supplied. The OK and Cancel buttons raise the
''' base class submit and cancel events.
''' </summary>
Friend Class SelMultipleDropDown
    Inherits SelDropDownBase

    Private pDisplayValues As API.ISelFullSelectedValues
    Private pSelections As API.ISelFullSelectedValues
    
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        MyBase.OnSubmitValues()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        MyBase.OnCancelValues()
    End Sub

    Friend Overrides ReadOnly Property Selections() As API.ISelFullSelectedValues
        Get
            ' Each read rebuilds pSelections from the current check marks, so the result matches
            ' the list at the moment of the call.
            FillSelections(chlListBox.CheckedItems)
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
        chlListBox.Items.Clear()
        Dim selValue As API.ISelFullSelectedValue
        Dim newEntry As SelComboBoxEntry

        If Not pDisplayValues Is Nothing Then
            For Each selValue In pDisplayValues
                newEntry = New SelComboBoxEntry
                newEntry.Key = selValue.ValueLowExt
                ' An entry without text shows its key in quotes. For example, ValueLowExt ABC with
                ' empty text is listed as 'ABC'.
                If selValue.ValueLowText Is Nothing OrElse Len(selValue.ValueLowText) < 1 Then
                    newEntry.Text = "'" & selValue.ValueLowExt & "'"
                Else
                    newEntry.Text = selValue.ValueLowText
                End If
                newEntry.Value = selValue
                chlListBox.Items.Add(newEntry)
            Next
        End If
    End Sub

    'Führt die Selektionen in der Controlliste zusammen und stellt das Selections Property um
    Private Sub FillSelections(ByVal iValues As CheckedListBox.CheckedItemCollection)
        If iValues Is Nothing Then
            If Not pSelections Is Nothing Then
                pSelections.Clear()
            End If
        Else
            pSelections = New API.SelSelectedValues("dummy")

            ' The cast holds because RefreshValues adds only SelComboBoxEntry items to the list.
            For Each item As SelComboBoxEntry In iValues
                pSelections.Add(item.Value)
            Next
        End If
    End Sub
End Class
