Option Strict On
Option Explicit On

''' <summary>
''' Which operators a selection on an attribute may use in one format. A new instance allows
''' none.
''' </summary>
Public Class SelAllowedOperators

    Private mEqual As Boolean
    Private mNotEqual As Boolean
    Private mLessThan As Boolean
    Private mLessEqual As Boolean
    Private mGreaterThan As Boolean
    Private mGreaterEqual As Boolean
    Private mBetween As Boolean
    Private mNotBetween As Boolean
    Private mContainsPattern As Boolean

    Public Property Equal() As Boolean
        Get
            Return mEqual
        End Get
        Set(ByVal iValue As Boolean)
            mEqual = iValue
        End Set
    End Property

    Public Property NotEqual() As Boolean
        Get
            Return mNotEqual
        End Get
        Set(ByVal iValue As Boolean)
            mNotEqual = iValue
        End Set
    End Property

    Public Property LessThan() As Boolean
        Get
            Return mLessThan
        End Get
        Set(ByVal iValue As Boolean)
            mLessThan = iValue
        End Set
    End Property

    Public Property LessEqual() As Boolean
        Get
            Return mLessEqual
        End Get
        Set(ByVal iValue As Boolean)
            mLessEqual = iValue
        End Set
    End Property

    Public Property GreaterThan() As Boolean
        Get
            Return mGreaterThan
        End Get
        Set(ByVal iValue As Boolean)
            mGreaterThan = iValue
        End Set
    End Property

    Public Property GreaterEqual() As Boolean
        Get
            Return mGreaterEqual
        End Get
        Set(ByVal iValue As Boolean)
            mGreaterEqual = iValue
        End Set
    End Property

    Public Property Between() As Boolean
        Get
            Return mBetween
        End Get
        Set(ByVal iValue As Boolean)
            mBetween = iValue
        End Set
    End Property

    Public Property NotBetween() As Boolean
        Get
            Return mNotBetween
        End Get
        Set(ByVal iValue As Boolean)
            mNotBetween = iValue
        End Set
    End Property

    Public Property ContainsPattern() As Boolean
        Get
            Return mContainsPattern
        End Get
        Set(ByVal iValue As Boolean)
            mContainsPattern = iValue
        End Set
    End Property

End Class

''' <summary>
''' Which texts of its values a characteristic has. A new instance has none.
''' </summary>
Public Class SelAllowedTextTypes

    Private mShortText As Boolean
    Private mMediumText As Boolean
    Private mLongText As Boolean

    Public Property ShortText() As Boolean
        Get
            Return mShortText
        End Get
        Set(ByVal iValue As Boolean)
            mShortText = iValue
        End Set
    End Property

    Public Property MediumText() As Boolean
        Get
            Return mMediumText
        End Get
        Set(ByVal iValue As Boolean)
            mMediumText = iValue
        End Set
    End Property

    Public Property LongText() As Boolean
        Get
            Return mLongText
        End Get
        Set(ByVal iValue As Boolean)
            mLongText = iValue
        End Set
    End Property

End Class
