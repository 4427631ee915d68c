Option Strict On
Option Explicit On

''' <summary>
''' Personal values in order, each key held once. Positions are zero-based.
''' </summary>
Public Class SelPersonalValues
    Implements ISelPersonalValues

    Private mValues As New List(Of ISelPersonalValue)

    ''' <param name="iName">Name of the collection; callers pass a placeholder and nothing reads it.</param>
    Public Sub New(ByVal iName As String)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ISelPersonalValues.Count
        Get
            Return mValues.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelPersonalValue Implements ISelPersonalValues.Item
        Get
            Return mValues(iIndex)
        End Get
    End Property

    ''' <summary>The value with this key, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal iKey As String) As ISelPersonalValue Implements ISelPersonalValues.Item
        Get
            Dim lIndex As Integer = IndexOf(iKey)
            If lIndex < 0 Then
                Return Nothing
            End If
            Return mValues(lIndex)
        End Get
    End Property

    Public Function Contains(ByVal iKey As String) As Boolean Implements ISelPersonalValues.Contains
        Return IndexOf(iKey) >= 0
    End Function

    ''' <summary>Appends iValue; its key must not be held yet.</summary>
    Public Sub Add(ByVal iValue As ISelPersonalValue) Implements ISelPersonalValues.Add
        Insert(mValues.Count, iValue)
    End Sub

    ''' <summary>Puts iValue at iIndex; its key must not be held yet.</summary>
    Public Sub Insert(ByVal iIndex As Integer, ByVal iValue As ISelPersonalValue) Implements ISelPersonalValues.Insert
        If Contains(iValue.Key) Then
            Throw New ArgumentException("A personal value with key '" & iValue.Key & "' is already held.", "iValue")
        End If
        mValues.Insert(iIndex, iValue)
    End Sub

    ''' <summary>Removes the value with this key; a key not held changes nothing.</summary>
    Public Sub Remove(ByVal iKey As String) Implements ISelPersonalValues.Remove
        Dim lIndex As Integer = IndexOf(iKey)
        If lIndex >= 0 Then
            mValues.RemoveAt(lIndex)
        End If
    End Sub

    Public Sub Clear() Implements ISelPersonalValues.Clear
        mValues.Clear()
    End Sub

    ''' <summary>True while the entries are current; set False to have them loaded again.</summary>
    Public Property ValidValues As Boolean = True Implements ISelPersonalValues.ValidValues

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mValues.GetEnumerator()
    End Function

    Private Function IndexOf(ByVal iKey As String) As Integer
        For lIndex As Integer = 0 To mValues.Count - 1
            If mValues(lIndex).Key = iKey Then
                Return lIndex
            End If
        Next
        Return -1
    End Function

End Class
