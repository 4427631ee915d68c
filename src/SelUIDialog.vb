' Part of a dialog-based selector. It asks for a fresh context, loads the converted current
' selections into the form and shows it modally. It can also swap in a new context.
Imports com.sap.bi.et.selector.api

Partial Public Class SelUIDialog
    Implements ISelSelector

#Region "Private Functions"

    Private Function GetUserSelection() As Boolean
        Dim lResult As Boolean
        RaiseContextNeeded()
        mDialogForm.InitialDataDisplay(SelUIUtil.ConvertSelections(mContext.Selections, Context.SelectionObject))
        ' True only when the dialog closes with OK; any other result gives False.
        If mDialogForm.ShowDialog() = DialogResult.OK Then
            lResult = True
        Else
            lResult = False
        End If
        Return lResult
    End Function

    Private Sub ChangeContext(ByVal pNewContext As ISelContext)
        mContext = pNewContext
        ClearAllCache()
        FillContextFromOptions(mContext)
        ' Order matters: the cache is cleared and options are applied before the selections
        ' change. The controller is then rebuilt on the new context.
        ChangeSelections()
        Me.mDialogForm.Controller = New SelUIDialogController(mContext)

    End Sub

#End Region

End Class
