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

    Public Property TechName As String Implements ISelPersonalValue.TechName
    Public Property DisplayText As String Implements ISelPersonalValue.DisplayText
    Public Property LowFlag As SELTPersValFlag Implements ISelPersonalValue.LowFlag
    Public Property HighFlag As SELTPersValFlag Implements ISelPersonalValue.HighFlag
    Public Property [Operator] As SELTOperatorType Implements ISelPersonalValue.Operator
    Public Property Sign As SELTSignType Implements ISelPersonalValue.Sign
    Public Property NodeIObjName As String Implements ISelPersonalValue.NodeIObjName
    Public Property LowExternalValueNC As String Implements ISelPersonalValue.LowExternalValueNC
    Public Property ValueSetId As String Implements ISelPersonalValue.ValueSetId
    Public Property ValueSetText As String Implements ISelPersonalValue.ValueSetText

    ''' <summary>The selection this entry stands for; Nothing for a value set.</summary>
    Public Property SelectedValue As ISelFullSelectedValue
#End Region

End Class
