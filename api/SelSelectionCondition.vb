Option Strict On
Option Explicit On

''' <summary>
''' A restriction on the values read: object, value, operator, sign and format.
''' </summary>
Public Class SelSelectionCondition
    Implements ISelSelectionCondition

    Private mObjName As String
    Private mLowValue As String
    Private mOperator As SELTOperatorType
    Private mSign As SELTSignType
    Private mPresentationFormat As SELTPresFormat

    ''' <summary>Equal conditions have equal keys: object, sign, operator, value and format.</summary>
    Public Overridable ReadOnly Property Key() As String Implements ISelSelectionCondition.Key
        Get
            Return String.Join("|", mObjName, SELConvert.ToAbap(mSign), SELConvert.ToAbap(mOperator), mLowValue, CInt(mPresentationFormat).ToString())
        End Get
    End Property

    Public Property ObjName() As String Implements ISelSelectionCondition.ObjName
        Get
            Return mObjName
        End Get
        Set(ByVal iValue As String)
            mObjName = iValue
        End Set
    End Property

    Public Property LowValue() As String Implements ISelSelectionCondition.LowValue
        Get
            Return mLowValue
        End Get
        Set(ByVal iValue As String)
            mLowValue = iValue
        End Set
    End Property

    Public Property [Operator]() As SELTOperatorType Implements ISelSelectionCondition.Operator
        Get
            Return mOperator
        End Get
        Set(ByVal iValue As SELTOperatorType)
            mOperator = iValue
        End Set
    End Property

    Public Property Sign() As SELTSignType Implements ISelSelectionCondition.Sign
        Get
            Return mSign
        End Get
        Set(ByVal iValue As SELTSignType)
            mSign = iValue
        End Set
    End Property

    Public Property PresentationFormat() As SELTPresFormat Implements ISelSelectionCondition.PresentationFormat
        Get
            Return mPresentationFormat
        End Get
        Set(ByVal iValue As SELTPresFormat)
            mPresentationFormat = iValue
        End Set
    End Property

End Class

''' <summary>
''' A search condition; in a hierarchy also a high value, a start node and a depth.
''' </summary>
Public Class SelHierSelectionCondition
    Inherits SelSelectionCondition
    Implements ISelHierSelectionCondition

    Private mHighValue As String
    Private mParentNodeId As String
    Private mMaxSearchLevel As Integer

    Public Overrides ReadOnly Property Key() As String
        Get
            Return String.Join("|", MyBase.Key, mHighValue, mParentNodeId, mMaxSearchLevel.ToString())
        End Get
    End Property

    Public Property HighValue() As String Implements ISelHierSelectionCondition.HighValue
        Get
            Return mHighValue
        End Get
        Set(ByVal iValue As String)
            mHighValue = iValue
        End Set
    End Property

    ''' <summary>NodeKey of the node below which is searched.</summary>
    Public Property ParentNodeId() As String Implements ISelHierSelectionCondition.ParentNodeId
        Get
            Return mParentNodeId
        End Get
        Set(ByVal iValue As String)
            mParentNodeId = iValue
        End Set
    End Property

    Public Property MaxSearchLevel() As Integer Implements ISelHierSelectionCondition.MaxSearchLevel
        Get
            Return mMaxSearchLevel
        End Get
        Set(ByVal iValue As Integer)
            mMaxSearchLevel = iValue
        End Set
    End Property

End Class
