''' <summary>
''' An immutable key/text pair whose ToString returns the text. A missing or blank text falls back
''' to the key in single quotes.
''' </summary>
Friend Class SelUIKeyTextValue
    Implements ISelUIKeyTextValue

#Region "private Attributes"
    Private mKey As String
    Private mText As String
#End Region

#Region "constructors"
    Public Sub New(ByVal pKey As String, ByVal pText As String)
        mKey = pKey
        ' Example: key "X1" with text "  " stores "'X1'" as the text. The Nothing check comes
        ' first, so Trim never sees Nothing.
        If pText Is Nothing OrElse Trim(pText) = String.Empty Then
            mText = "'" & pKey & "'"
        Else
            mText = pText
        End If
    End Sub
    Private Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Key() As String Implements ISelUIKeyTextValue.Key
        Get
            Key = mKey
        End Get
    End Property
    Public ReadOnly Property Text() As String Implements ISelUIKeyTextValue.Text
        Get
            Text = mText
        End Get
    End Property
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ToString = mText
    End Function
#End Region

End Class
