''' <summary>
''' A dictionary of key/text values keyed by each value's Key, for lookup by key string.
''' </summary>
Friend Class SelUIKeyTextValues
    Inherits System.Collections.DictionaryBase


#Region "public constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    Public Sub Add(ByVal pValue As ISelUIKeyTextValue)
        ' A duplicate key throws ArgumentException, and a Nothing key throws
        ' ArgumentNullException.
        Dictionary.Add(pValue.Key, pValue)
    End Sub
#End Region

#Region "Properties"
    Default Public Property Item(ByVal pKey As String) As ISelUIKeyTextValue
        Get
            ' A missing key returns Nothing instead of throwing. The setter adds the key when
            ' absent and replaces the value when present.
            If Dictionary.Contains(pKey) Then
                Return DirectCast(Dictionary.Item(pKey), ISelUIKeyTextValue)
            Else
                Return Nothing

            End If
        End Get
        Set(ByVal value As ISelUIKeyTextValue)
            Dictionary.Item(pKey) = value
        End Set
    End Property
#End Region

End Class
