Option Strict On
Option Explicit On

''' <summary>
''' One filter for reading personal values: which kind of entry, which parameter selection and
''' which sign. A class, so one instance may fill several slots of a filter array.
''' </summary>
Public Class SelPersFilterCondition

    Private mValueFlag As SELTPersValFlag
    Private mParameterSelection As SELTParameterSelection
    Private mSign As SELTSignType

    Public Property ValueFlag() As SELTPersValFlag
        Get
            Return mValueFlag
        End Get
        Set(ByVal iValue As SELTPersValFlag)
            mValueFlag = iValue
        End Set
    End Property

    Public Property ParameterSelection() As SELTParameterSelection
        Get
            Return mParameterSelection
        End Get
        Set(ByVal iValue As SELTParameterSelection)
            mParameterSelection = iValue
        End Set
    End Property

    Public Property Sign() As SELTSignType
        Get
            Return mSign
        End Get
        Set(ByVal iValue As SELTSignType)
            mSign = iValue
        End Set
    End Property

End Class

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
