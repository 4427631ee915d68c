' Part of a hierarchy selector. It passes the stored context and selections to a hierarchy dialog,
' shows it modally and reports whether the user confirmed with OK.
Imports com.sap.bi.et.selector.api

Partial Public Class SelUIHierarchySelector
    Implements ISelSelector

#Region "Member"
    ' the current selections
    Private pSelections As ISelFullSelectedValues
#End Region

#Region "ISelSelector"

#Region "Properties"

    Public Function ShowSelector() As Boolean Implements ISelSelector.ShowSelector
        Dim lResult As Boolean = False
        Me.pSelHierDialog.SelectorContext = pContext
        Me.pSelHierDialog.Selections = pSelections
        If Me.pSelHierDialog.ShowDialog = DialogResult.OK Then
            lResult = True
        End If
        ' The selector disposes itself after every showing, on OK or not; the outcome is already
        ' held in lResult.
        Me.Dispose()
        Return lResult
    End Function


#End Region

    Private Sub ChangeContext(ByVal cContext As ISelContext)
        ' Options are applied to the incoming context before it is stored and handed to the
        ' dialog.
        FillContextFromOptions(cContext)
        pContext = cContext
        Me.pSelHierDialog.SelectorContext = pContext
    End Sub

#End Region

End Class
