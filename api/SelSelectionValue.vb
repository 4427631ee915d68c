Option Strict On
Option Explicit On

''' <summary>
''' A value offered by the value help, with its texts and the keys and texts of its attributes.
''' </summary>
Public Class SelSelectionValue
    Implements ISelSelectionValue

#Region "Member fields"
    Private mTechName As String
    Private mInternalValue As String
    Private mExternalValueNC As String
    Private mAttributeKeys As New Dictionary(Of String, String)
    Private mAttributeTexts As New Dictionary(Of String, String)
#End Region

    ''' <param name="iTechName">The external key (for a compound characteristic the concatenated one).</param>
    ''' <param name="iInternalValue">The internal key.</param>
    Public Sub New(ByVal iTechName As String, ByVal iInternalValue As String)
        mTechName = iTechName
        mInternalValue = iInternalValue
    End Sub

    Public ReadOnly Property TechName() As String Implements ISelSelectionValue.TechName
        Get
            Return mTechName
        End Get
    End Property

    Public ReadOnly Property InternalValue() As String Implements ISelSelectionValue.InternalValue
        Get
            Return mInternalValue
        End Get
    End Property

    ''' <summary>The external key without the compounding parents; TechName while none is set.</summary>
    Public Property ExternalValueNC() As String Implements ISelSelectionValue.ExternalValueNC
        Get
            If mExternalValueNC Is Nothing Then
                Return mTechName
            End If
            Return mExternalValueNC
        End Get
        Set(ByVal iValue As String)
            mExternalValueNC = iValue
        End Set
    End Property

    ''' <summary>In a hierarchy, False for a value that has nodes below it.</summary>
    Public Property IsLeafNode As Boolean = True Implements ISelSelectionValue.IsLeafNode

    ''' <summary>The key of the value's attribute; Nothing when the attribute is not set.</summary>
    Public ReadOnly Property AttributeKey(ByVal iAttributeTechName As String) As String Implements ISelSelectionValue.AttributeKey
        Get
            Dim lKey As String = Nothing
            mAttributeKeys.TryGetValue(iAttributeTechName, lKey)
            Return lKey
        End Get
    End Property

    Public ReadOnly Property AttributeText(ByVal iAttributeTechName As String) As String Implements ISelSelectionValue.AttributeText
        Get
            Dim lText As String = Nothing
            mAttributeTexts.TryGetValue(iAttributeTechName, lText)
            Return lText
        End Get
    End Property

    ''' <summary>Sets key and text of one attribute of this value.</summary>
    Public Sub SetAttribute(ByVal iAttributeTechName As String, ByVal iKey As String, ByVal iText As String)
        mAttributeKeys(iAttributeTechName) = iKey
        mAttributeTexts(iAttributeTechName) = iText
    End Sub

    Public Property DisplayText As String Implements ISelTexts.DisplayText
    Public Property ShortText As String Implements ISelTexts.ShortText
    Public Property MediumText As String Implements ISelTexts.MediumText
    Public Property LongText As String Implements ISelTexts.LongText

End Class

''' <summary>
''' Values offered by the value help, zero-based.
''' </summary>
Public Class SelSelectionValues
    Implements ISelSelectionValues

    Private mValues As New List(Of ISelSelectionValue)

    Public ReadOnly Property Count() As Integer Implements ISelSelectionValues.Count
        Get
            Return mValues.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelSelectionValue Implements ISelSelectionValues.Item
        Get
            Return mValues(iIndex)
        End Get
    End Property

    Public Sub Add(ByVal iValue As ISelSelectionValue)
        mValues.Add(iValue)
    End Sub

End Class
