Option Strict On
Option Explicit On

''' <summary>
''' A history or favourite entry. An entry made from a selection keeps that selection
''' (SelectedValue), so it converts back unchanged; a saved value set has none and is known by
''' its ValueSetId.
''' </summary>
Public Class SelPersonalValue
    Implements ISelPersonalValue

#Region "Member fields"
    Private mKey As String
    Private mTechName As String
    Private mDisplayText As String
    Private mLowFlag As SELTPersValFlag
    Private mHighFlag As SELTPersValFlag
    Private mOperator As SELTOperatorType
    Private mSign As SELTSignType
    Private mNodeIObjName As String
    Private mLowExternalValueNC As String
    Private mValueSetId As String
    Private mValueSetText As String
    Private mSelectedValue As ISelFullSelectedValue
#End Region

    ''' <param name="iKey">The key the entry is found by in its collection.</param>
    Public Sub New(ByVal iKey As String)
        mKey = iKey
    End Sub

#Region "Properties"
    Public ReadOnly Property Key() As String Implements ISelPersonalValue.Key
        Get
            Return mKey
        End Get
    End Property

    Public Property TechName() As String Implements ISelPersonalValue.TechName
        Get
            Return mTechName
        End Get
        Set(ByVal iValue As String)
            mTechName = iValue
        End Set
    End Property

    Public Property DisplayText() As String Implements ISelPersonalValue.DisplayText
        Get
            Return mDisplayText
        End Get
        Set(ByVal iValue As String)
            mDisplayText = iValue
        End Set
    End Property

    Public Property LowFlag() As SELTPersValFlag Implements ISelPersonalValue.LowFlag
        Get
            Return mLowFlag
        End Get
        Set(ByVal iValue As SELTPersValFlag)
            mLowFlag = iValue
        End Set
    End Property

    Public Property HighFlag() As SELTPersValFlag Implements ISelPersonalValue.HighFlag
        Get
            Return mHighFlag
        End Get
        Set(ByVal iValue As SELTPersValFlag)
            mHighFlag = iValue
        End Set
    End Property

    Public Property [Operator]() As SELTOperatorType Implements ISelPersonalValue.Operator
        Get
            Return mOperator
        End Get
        Set(ByVal iValue As SELTOperatorType)
            mOperator = iValue
        End Set
    End Property

    Public Property Sign() As SELTSignType Implements ISelPersonalValue.Sign
        Get
            Return mSign
        End Get
        Set(ByVal iValue As SELTSignType)
            mSign = iValue
        End Set
    End Property

    Public Property NodeIObjName() As String Implements ISelPersonalValue.NodeIObjName
        Get
            Return mNodeIObjName
        End Get
        Set(ByVal iValue As String)
            mNodeIObjName = iValue
        End Set
    End Property

    Public Property LowExternalValueNC() As String Implements ISelPersonalValue.LowExternalValueNC
        Get
            Return mLowExternalValueNC
        End Get
        Set(ByVal iValue As String)
            mLowExternalValueNC = iValue
        End Set
    End Property

    Public Property ValueSetId() As String Implements ISelPersonalValue.ValueSetId
        Get
            Return mValueSetId
        End Get
        Set(ByVal iValue As String)
            mValueSetId = iValue
        End Set
    End Property

    Public Property ValueSetText() As String Implements ISelPersonalValue.ValueSetText
        Get
            Return mValueSetText
        End Get
        Set(ByVal iValue As String)
            mValueSetText = iValue
        End Set
    End Property

    ''' <summary>The selection this entry stands for; Nothing for a value set.</summary>
    Public Property SelectedValue() As ISelFullSelectedValue
        Get
            Return mSelectedValue
        End Get
        Set(ByVal iValue As ISelFullSelectedValue)
            mSelectedValue = iValue
        End Set
    End Property
#End Region

End Class
