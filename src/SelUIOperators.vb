''' <summary>
''' SelUIOperator pairs an operator type with a caption, and its ToString returns the caption so
''' list controls show it. SelUIOperators holds these in order behind a one-based indexer. Its
''' Contains checks object identity, not value: a separate SelUIOperator with the same type and
''' caption is reported as absent.
''' </summary>
Friend Class SelUIOperator

#Region "private Attributes"
    Private mOperatorType As api.SELTOperatorType
    Private mCaption As String
#End Region

#Region "Properties"
    Public ReadOnly Property OperatorType() As api.SELTOperatorType
        Get
            OperatorType = mOperatorType
        End Get
    End Property
    Public ReadOnly Property Caption() As String
        Get
            Caption = mCaption
        End Get
    End Property
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ToString = mCaption
    End Function
#End Region

#Region "constructors"
    Public Sub New(ByVal pOperatorType As api.SELTOperatorType, ByVal pCaption As String)
        mOperatorType = pOperatorType
        mCaption = pCaption
    End Sub
#End Region

End Class
''' <summary>
''' A list of SelUIOperator objects, with Add, a one-based indexer and identity-based lookup.
''' </summary>
Friend Class SelUIOperators
    Inherits System.Collections.CollectionBase


#Region "public constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    Public Sub Add(ByVal pOperator As SelUIOperator)
        MyBase.List.Add(pOperator)
    End Sub
#End Region

#Region "Properties"
    Default Public Property Item(ByVal pIndex As Integer) As SelUIOperator
        Get
            ' Item(1) reads List(0). An index of 0 or above Count throws
            ' ArgumentOutOfRangeException.
            Return CType(List(pIndex - 1), SelUIOperator)

        End Get
        Set(ByVal Value As SelUIOperator)
            List(pIndex - 1) = Value
        End Set
    End Property
#End Region

#Region "public methods"
    Public Function Contains(ByVal pOperator As SelUIOperator) As Boolean
        ' Nothing is never reported as contained.
        If pOperator Is Nothing Then
            Return False
        Else
            For Each lOperator As SelUIOperator In List()
                If lOperator Is pOperator Then Return True
            Next
        End If
        Return False
    End Function
#End Region

End Class
