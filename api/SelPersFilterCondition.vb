Option Strict On
Option Explicit On

''' <summary>
''' One filter for reading personal values: which kind of entry, which parameter selection and
''' which sign. A value type: SelUIUtil.GetFilterConditions fills the slots of a filter array from
''' one variable that it changes between the slots, so each slot keeps its own copy.
''' </summary>
Public Structure SelPersFilterCondition

    Public Property ValueFlag As SELTPersValFlag
    Public Property ParameterSelection As SELTParameterSelection
    Public Property Sign As SELTSignType

End Structure

''' <summary>
''' A filter array (SelPersFilterCondition()) under another name. It converts to and from the
''' array, so it can hold what SelUIUtil.GetFilterConditions returns and be passed where an array
''' is expected. Nothing stays Nothing either way.
''' </summary>
Public NotInheritable Class ISelFilterConditions

    Private mConditions As SelPersFilterCondition()

    Private Sub New(ByVal iConditions As SelPersFilterCondition())
        mConditions = iConditions
    End Sub

    Public Shared Widening Operator CType(ByVal iConditions As SelPersFilterCondition()) As ISelFilterConditions
        If iConditions Is Nothing Then
            Return Nothing
        End If
        Return New ISelFilterConditions(iConditions)
    End Operator

    Public Shared Widening Operator CType(ByVal iConditions As ISelFilterConditions) As SelPersFilterCondition()
        If iConditions Is Nothing Then
            Return Nothing
        End If
        Return iConditions.mConditions
    End Operator

End Class
