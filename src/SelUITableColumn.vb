Option Strict On
Option Explicit On 

''' <summary>
''' An immutable key and text pair. Both values are set only by the constructor.
''' </summary>
Friend Class SelUITableColumn
    Implements ISelUITableColumn

  Private mKey As String
  Private mText As String

  Sub New(ByVal pKey As String, ByVal pText As String)
    mKey = pKey : mText = pText
  End Sub

  ''' <summary>
  ''' Blocks parameterless construction. The assertion fails in debug builds if code inside this
  ''' class calls it.
  ''' </summary>
  Private Sub New()
    Debug.Assert(False)
  End Sub
  ''' <summary>Returns the key of the table column</summary>
  ''' <returns>Key of column</returns>
  Public ReadOnly Property Key() As String Implements ISelUITableColumn.Key
    Get
      Key = mKey
    End Get
  End Property
  ''' <summary>Returns the display text of the table column</summary>
  ''' <returns>Column text</returns>
  Public ReadOnly Property Text() As String Implements ISelUITableColumn.Text
    Get
      Text = mText
    End Get
  End Property
End Class
