Option Strict On
Option Explicit On

''' <summary>
''' A restriction on the values read: object, value, operator, sign and format.
''' </summary>
Public Class SelSelectionCondition
    Implements ISelSelectionCondition

    ''' <summary>Equal conditions have equal keys: object, sign, operator, value and format.</summary>
    Public Overridable ReadOnly Property Key() As String Implements ISelSelectionCondition.Key
        Get
            Return String.Join("|", ObjName, SELConvert.ToAbap(Sign), SELConvert.ToAbap([Operator]), LowValue, CInt(PresentationFormat).ToString())
        End Get
    End Property

    Public Property ObjName As String Implements ISelSelectionCondition.ObjName

    Public Property LowValue As String Implements ISelSelectionCondition.LowValue

    Public Property [Operator] As SELTOperatorType Implements ISelSelectionCondition.Operator

    Public Property Sign As SELTSignType Implements ISelSelectionCondition.Sign

    Public Property PresentationFormat As SELTPresFormat Implements ISelSelectionCondition.PresentationFormat

End Class

''' <summary>
''' A search condition; in a hierarchy also a high value, a start node and a depth.
''' </summary>
Public Class SelHierSelectionCondition
    Inherits SelSelectionCondition
    Implements ISelHierSelectionCondition

    Public Overrides ReadOnly Property Key() As String
        Get
            Return String.Join("|", MyBase.Key, HighValue, ParentNodeId, MaxSearchLevel.ToString())
        End Get
    End Property

    Public Property HighValue As String Implements ISelHierSelectionCondition.HighValue

    ''' <summary>NodeKey of the node below which is searched.</summary>
    Public Property ParentNodeId As String Implements ISelHierSelectionCondition.ParentNodeId

    Public Property MaxSearchLevel As Integer Implements ISelHierSelectionCondition.MaxSearchLevel

End Class
