Option Strict On
Option Explicit On

''' <summary>
''' One chosen selection. A new value includes ("I") and compares equal ("EQ") until told
''' otherwise; every other field is empty.
''' </summary>
Public Class SelSelectedValue
    Implements ISelFullSelectedValue

#Region "Value"
    ''' <summary>
    ''' Sign and operator are plain strings here, not the SELTSignType and SELTOperatorType enums
    ''' that personal values and conditions use, so any mapping between the two forms happens
    ''' outside this class.
    ''' </summary>
    Public Property ValueSign As String = "I" Implements ISelSelectedValue.ValueSign
    Public Property ValueOperator As String = "EQ" Implements ISelFullSelectedValue.ValueOperator
    Public Property InfoObjectName As String Implements ISelFullSelectedValue.InfoObjectName
    ''' <summary>
    ''' The low and high flags use SELTLowHighFlag, while a personal value's flags use
    ''' SELTPersValFlag. An entry made from a selection keeps this object whole rather than copying
    ''' these flags across.
    ''' </summary>
    Public Property LowFlag As SELTLowHighFlag Implements ISelFullSelectedValue.LowFlag
    Public Property HighFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HighFlag
    ''' <summary>
    ''' Each bound comes in internal, external and text forms, each with an NC twin;
    ''' SelSelectionValue documents its NC key as the key without the compounding parents. Nothing
    ''' here keeps a field and its NC twin in step, so a writer must set both.
    ''' </summary>
    Public Property ValueLowInt As String Implements ISelFullSelectedValue.ValueLowInt
    Public Property ValueLowIntNC As String Implements ISelFullSelectedValue.ValueLowIntNC
    Public Property ValueLowExt As String Implements ISelFullSelectedValue.ValueLowExt
    Public Property ValueLowExtNC As String Implements ISelFullSelectedValue.ValueLowExtNC
    Public Property ValueLowText As String Implements ISelFullSelectedValue.ValueLowText
    Public Property ValueHighInt As String Implements ISelFullSelectedValue.ValueHighInt
    Public Property ValueHighIntNC As String Implements ISelFullSelectedValue.ValueHighIntNC
    Public Property ValueHighExt As String Implements ISelFullSelectedValue.ValueHighExt
    Public Property ValueHighExtNC As String Implements ISelFullSelectedValue.ValueHighExtNC
    Public Property ValueHighText As String Implements ISelFullSelectedValue.ValueHighText
    Public Property ShiftLow As String Implements ISelFullSelectedValue.ShiftLow
    Public Property ShiftHigh As String Implements ISelFullSelectedValue.ShiftHigh
    ''' <summary>
    ''' Only a flag is stored; nothing in this class reads it or switches between the NC and plain
    ''' fields.
    ''' </summary>
    Public Property IsNonConcatenatedMode As Boolean Implements ISelFullSelectedValue.IsNonConcatenatedMode

    ''' <summary>The info object of a hierarchy node; set only for nodes that have children.</summary>
    Public Property NodeIObjName As String Implements ISelFullSelectedValue.NodeIObjName

    ''' <summary>For a hierarchy node, its NodeKey.</summary>
    Public Property Tag As Object Implements ISelFullSelectedValue.Tag
#End Region

#Region "Hierarchy"
    ''' <summary>
    ''' Hierarchy name, version and date-to each come as a flag plus internal, external and text
    ''' strings; the temporary hierarchy has only a flag and one value. All are empty for a plain
    ''' value.
    ''' </summary>
    Public Property HierNameFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HierNameFlag
    Public Property HierName As String Implements ISelFullSelectedValue.HierName
    Public Property HierNameExt As String Implements ISelFullSelectedValue.HierNameExt
    Public Property HierText As String Implements ISelFullSelectedValue.HierText
    Public Property HierVersionFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HierVersionFlag
    Public Property HierVersion As String Implements ISelFullSelectedValue.HierVersion
    Public Property HierVersionExt As String Implements ISelFullSelectedValue.HierVersionExt
    Public Property HierVersionText As String Implements ISelFullSelectedValue.HierVersionText
    Public Property HierDateToFlag As SELTLowHighFlag Implements ISelFullSelectedValue.HierDateToFlag
    Public Property HierDateTo As String Implements ISelFullSelectedValue.HierDateTo
    Public Property HierDateToExt As String Implements ISelFullSelectedValue.HierDateToExt
    Public Property HierDateToText As String Implements ISelFullSelectedValue.HierDateToText
    Public Property TempHierFlag As SELTLowHighFlag Implements ISelFullSelectedValue.TempHierFlag
    Public Property TempHierValue As String Implements ISelFullSelectedValue.TempHierValue
#End Region

    ''' <summary>A copy with the same field values (the Tag object itself is shared).</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Every field but Tag is a String, an enum or a Boolean, so a shallow copy suffices:
        ' setting a property on the clone never changes the original. The result is typed Object
        ' and must be cast back.
        Return Me.MemberwiseClone()
    End Function

End Class
