Option Strict On
Option Explicit On

''' <summary>
''' Which operators a selection on an attribute may use in one format. A new instance allows
''' none.
''' </summary>
Public Class SelAllowedOperators

    Public Property Equal As Boolean
    Public Property NotEqual As Boolean
    Public Property LessThan As Boolean
    Public Property LessEqual As Boolean
    Public Property GreaterThan As Boolean
    Public Property GreaterEqual As Boolean
    Public Property Between As Boolean
    Public Property NotBetween As Boolean
    Public Property ContainsPattern As Boolean

End Class

''' <summary>
''' Which texts of its values a characteristic has. A new instance has none.
''' </summary>
Public Class SelAllowedTextTypes

    Public Property ShortText As Boolean
    Public Property MediumText As Boolean
    Public Property LongText As Boolean

End Class
