Option Strict On
Option Explicit On

''' <summary>
''' One chosen selection. A new value includes ("I") and compares equal ("EQ") until told
''' otherwise; every other field is empty.
''' </summary>
Public Class SelSelectedValue
    Implements ISelFullSelectedValue

#Region "Member fields"
    Private mValueSign As String = "I"
    Private mValueOperator As String = "EQ"
    Private mInfoObjectName As String
    Private mLowFlag As SELTLowHighFlag
    Private mHighFlag As SELTLowHighFlag
    Private mValueLowInt As String
    Private mValueLowIntNC As String
    Private mValueLowExt As String
    Private mValueLowExtNC As String
    Private mValueLowText As String
    Private mValueHighInt As String
    Private mValueHighIntNC As String
    Private mValueHighExt As String
    Private mValueHighExtNC As String
    Private mValueHighText As String
    Private mShiftLow As String
    Private mShiftHigh As String
    Private mIsNonConcatenatedMode As Boolean
    Private mNodeIObjName As String
    Private mTag As Object
    Private mHierNameFlag As SELTLowHighFlag
    Private mHierName As String
    Private mHierNameExt As String
    Private mHierText As String
    Private mHierVersionFlag As SELTLowHighFlag
    Private mHierVersion As String
    Private mHierVersionExt As String
    Private mHierVersionText As String
    Private mHierDateToFlag As SELTLowHighFlag
    Private mHierDateTo As String
    Private mHierDateToExt As String
    Private mHierDateToText As String
    Private mTempHierFlag As SELTLowHighFlag
    Private mTempHierValue As String
#End Region

#Region "Value"
    Public Property ValueSign() As String Implements ISelSelectedValue.ValueSign
        Get
            Return mValueSign
        End Get
        Set(ByVal iValue As String)
            mValueSign = iValue
        End Set
    End Property

    Public Property ValueOperator() As String Implements ISelFullSelectedValue.ValueOperator
        Get
            Return mValueOperator
        End Get
        Set(ByVal iValue As String)
            mValueOperator = iValue
        End Set
    End Property

    Public Property InfoObjectName() As String Implements ISelFullSelectedValue.InfoObjectName
        Get
            Return mInfoObjectName
        End Get
        Set(ByVal iValue As String)
            mInfoObjectName = iValue
        End Set
    End Property

    Public Property LowFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.LowFlag
        Get
            Return mLowFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mLowFlag = iValue
        End Set
    End Property

    Public Property HighFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.HighFlag
        Get
            Return mHighFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mHighFlag = iValue
        End Set
    End Property

    Public Property ValueLowInt() As String Implements ISelFullSelectedValue.ValueLowInt
        Get
            Return mValueLowInt
        End Get
        Set(ByVal iValue As String)
            mValueLowInt = iValue
        End Set
    End Property

    Public Property ValueLowIntNC() As String Implements ISelFullSelectedValue.ValueLowIntNC
        Get
            Return mValueLowIntNC
        End Get
        Set(ByVal iValue As String)
            mValueLowIntNC = iValue
        End Set
    End Property

    Public Property ValueLowExt() As String Implements ISelFullSelectedValue.ValueLowExt
        Get
            Return mValueLowExt
        End Get
        Set(ByVal iValue As String)
            mValueLowExt = iValue
        End Set
    End Property

    Public Property ValueLowExtNC() As String Implements ISelFullSelectedValue.ValueLowExtNC
        Get
            Return mValueLowExtNC
        End Get
        Set(ByVal iValue As String)
            mValueLowExtNC = iValue
        End Set
    End Property

    Public Property ValueLowText() As String Implements ISelFullSelectedValue.ValueLowText
        Get
            Return mValueLowText
        End Get
        Set(ByVal iValue As String)
            mValueLowText = iValue
        End Set
    End Property

    Public Property ValueHighInt() As String Implements ISelFullSelectedValue.ValueHighInt
        Get
            Return mValueHighInt
        End Get
        Set(ByVal iValue As String)
            mValueHighInt = iValue
        End Set
    End Property

    Public Property ValueHighIntNC() As String Implements ISelFullSelectedValue.ValueHighIntNC
        Get
            Return mValueHighIntNC
        End Get
        Set(ByVal iValue As String)
            mValueHighIntNC = iValue
        End Set
    End Property

    Public Property ValueHighExt() As String Implements ISelFullSelectedValue.ValueHighExt
        Get
            Return mValueHighExt
        End Get
        Set(ByVal iValue As String)
            mValueHighExt = iValue
        End Set
    End Property

    Public Property ValueHighExtNC() As String Implements ISelFullSelectedValue.ValueHighExtNC
        Get
            Return mValueHighExtNC
        End Get
        Set(ByVal iValue As String)
            mValueHighExtNC = iValue
        End Set
    End Property

    Public Property ValueHighText() As String Implements ISelFullSelectedValue.ValueHighText
        Get
            Return mValueHighText
        End Get
        Set(ByVal iValue As String)
            mValueHighText = iValue
        End Set
    End Property

    Public Property ShiftLow() As String Implements ISelFullSelectedValue.ShiftLow
        Get
            Return mShiftLow
        End Get
        Set(ByVal iValue As String)
            mShiftLow = iValue
        End Set
    End Property

    Public Property ShiftHigh() As String Implements ISelFullSelectedValue.ShiftHigh
        Get
            Return mShiftHigh
        End Get
        Set(ByVal iValue As String)
            mShiftHigh = iValue
        End Set
    End Property

    Public Property IsNonConcatenatedMode() As Boolean Implements ISelFullSelectedValue.IsNonConcatenatedMode
        Get
            Return mIsNonConcatenatedMode
        End Get
        Set(ByVal iValue As Boolean)
            mIsNonConcatenatedMode = iValue
        End Set
    End Property

    ''' <summary>The info object of a hierarchy node; set only for nodes that have children.</summary>
    Public Property NodeIObjName() As String Implements ISelFullSelectedValue.NodeIObjName
        Get
            Return mNodeIObjName
        End Get
        Set(ByVal iValue As String)
            mNodeIObjName = iValue
        End Set
    End Property

    ''' <summary>For a hierarchy node, its NodeKey.</summary>
    Public Property Tag() As Object Implements ISelFullSelectedValue.Tag
        Get
            Return mTag
        End Get
        Set(ByVal iValue As Object)
            mTag = iValue
        End Set
    End Property
#End Region

#Region "Hierarchy"
    Public Property HierNameFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.HierNameFlag
        Get
            Return mHierNameFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mHierNameFlag = iValue
        End Set
    End Property

    Public Property HierName() As String Implements ISelFullSelectedValue.HierName
        Get
            Return mHierName
        End Get
        Set(ByVal iValue As String)
            mHierName = iValue
        End Set
    End Property

    Public Property HierNameExt() As String Implements ISelFullSelectedValue.HierNameExt
        Get
            Return mHierNameExt
        End Get
        Set(ByVal iValue As String)
            mHierNameExt = iValue
        End Set
    End Property

    Public Property HierText() As String Implements ISelFullSelectedValue.HierText
        Get
            Return mHierText
        End Get
        Set(ByVal iValue As String)
            mHierText = iValue
        End Set
    End Property

    Public Property HierVersionFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.HierVersionFlag
        Get
            Return mHierVersionFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mHierVersionFlag = iValue
        End Set
    End Property

    Public Property HierVersion() As String Implements ISelFullSelectedValue.HierVersion
        Get
            Return mHierVersion
        End Get
        Set(ByVal iValue As String)
            mHierVersion = iValue
        End Set
    End Property

    Public Property HierVersionExt() As String Implements ISelFullSelectedValue.HierVersionExt
        Get
            Return mHierVersionExt
        End Get
        Set(ByVal iValue As String)
            mHierVersionExt = iValue
        End Set
    End Property

    Public Property HierVersionText() As String Implements ISelFullSelectedValue.HierVersionText
        Get
            Return mHierVersionText
        End Get
        Set(ByVal iValue As String)
            mHierVersionText = iValue
        End Set
    End Property

    Public Property HierDateToFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.HierDateToFlag
        Get
            Return mHierDateToFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mHierDateToFlag = iValue
        End Set
    End Property

    Public Property HierDateTo() As String Implements ISelFullSelectedValue.HierDateTo
        Get
            Return mHierDateTo
        End Get
        Set(ByVal iValue As String)
            mHierDateTo = iValue
        End Set
    End Property

    Public Property HierDateToExt() As String Implements ISelFullSelectedValue.HierDateToExt
        Get
            Return mHierDateToExt
        End Get
        Set(ByVal iValue As String)
            mHierDateToExt = iValue
        End Set
    End Property

    Public Property HierDateToText() As String Implements ISelFullSelectedValue.HierDateToText
        Get
            Return mHierDateToText
        End Get
        Set(ByVal iValue As String)
            mHierDateToText = iValue
        End Set
    End Property

    Public Property TempHierFlag() As SELTLowHighFlag Implements ISelFullSelectedValue.TempHierFlag
        Get
            Return mTempHierFlag
        End Get
        Set(ByVal iValue As SELTLowHighFlag)
            mTempHierFlag = iValue
        End Set
    End Property

    Public Property TempHierValue() As String Implements ISelFullSelectedValue.TempHierValue
        Get
            Return mTempHierValue
        End Get
        Set(ByVal iValue As String)
            mTempHierValue = iValue
        End Set
    End Property
#End Region

    ''' <summary>A copy with the same field values (the Tag object itself is shared).</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class
