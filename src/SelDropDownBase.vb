''' <summary>
''' Holds one entry for a drop-down list and defines the abstract base for the selector drop-down
''' controls. An entry keeps an arbitrary value object next to a key and its display strings. Its
''' ToString returns Text, so a list control shows whichever string Text picks. The base control
''' leaves Selections and DisplayValues to subclasses: assigning DisplayValues fills the list, and
''' reading Selections returns what the user chose. Subclasses raise SubmitValues or CancelValues
''' through the protected On methods, for example from their OK and Cancel button handlers.
''' </summary>
Public Class SelComboBoxEntry
    Implements ICloneable

    Private pValue As Object
    Private pKey As String
    Private pDisplayText As String
    Private pDisplayKey As String
    Private pForceKeyDisplay As Boolean = False
    Private pLongText As String
    Private pValidateTextString As String

    Public Property Value() As Object
        Get
            Return pValue
        End Get
        Set(ByVal Value As Object)
            pValue = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return pKey
        End Get
        Set(ByVal Value As String)
            pKey = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            ' Text returns the display text unless ForceKeyDisplay is on and DisplayKey is
            ' non-empty. For example, with ForceKeyDisplay True, DisplayKey "K1" and display text
            ' "Name", it returns "K1"; with an empty DisplayKey it returns "Name".
            If ForceKeyDisplay = False Then
                Return pDisplayText
            Else
                If (pDisplayKey Is Nothing OrElse pDisplayKey.Equals(String.Empty)) Then
                    Return pDisplayText
                Else
                    Return pDisplayKey
                End If
            End If
        End Get
        Set(ByVal Value As String)
            ' The setter writes only the display text, so after a set the getter can still return
            ' DisplayKey instead.
            pDisplayText = Value
        End Set
    End Property

    Public Property DisplayKey() As String
        Get
            Return pDisplayKey
        End Get
        Set(ByVal value As String)
            pDisplayKey = value
        End Set
    End Property

    Public Property ForceKeyDisplay() As Boolean
        Get
            Return pForceKeyDisplay
        End Get
        Set(ByVal value As Boolean)
            pForceKeyDisplay = value
        End Set
    End Property

    Public Property LongText() As String
        Get
            Return pLongText
        End Get
        Set(ByVal Value As String)
            pLongText = Value
        End Set
    End Property

    Public Property ValidateTextString() As String
        Get
            Return pValidateTextString
        End Get
        Set(ByVal value As String)
            pValidateTextString = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Text
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim lClone As SelComboBoxEntry

        ' MemberwiseClone copies every field, so the clone refers to the same Value object as the
        ' original rather than to a copy of it.
        lClone = CType(Me.MemberwiseClone, SelComboBoxEntry)
        lClone.Value = Value

        Return lClone
    End Function

End Class

Partial Public MustInherit Class SelDropDownBase
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend MustOverride ReadOnly Property Selections() As API.ISelFullSelectedValues
    Friend MustOverride Property DisplayValues() As API.ISelFullSelectedValues

    Friend Event SubmitValues()
    Friend Event CancelValues()

    Protected Overridable Sub OnSubmitValues()
        RaiseEvent SubmitValues()
    End Sub

    Protected Overridable Sub OnCancelValues()
        RaiseEvent CancelValues()
    End Sub

End Class
