Option Strict On
Option Explicit On

''' <summary>
''' An attribute of a characteristic with its texts and the operators it allows per format.
''' A new attribute is visible and allows values and value help; it supports no format until
''' SetAllowedOperators names one.
''' </summary>
Public Class SelAttribute
    Implements ISelAttribute, ISelTexts

#Region "Member fields"
    Private mTechName As String
    Private mDisplayText As String
    Private mAllowedOperators As New Dictionary(Of SELTPresFormat, SelAllowedOperators)
#End Region

    Public Sub New(ByVal iTechName As String)
        mTechName = iTechName
    End Sub

#Region "Texts"
    Public ReadOnly Property TechName() As String Implements ISelAttribute.TechName
        Get
            Return mTechName
        End Get
    End Property

    ''' <summary>The text shown for the attribute; its technical name while none is set.</summary>
    Public Property DisplayText() As String Implements ISelAttribute.DisplayText, ISelTexts.DisplayText
        Get
            If mDisplayText Is Nothing Then
                Return mTechName
            End If
            Return mDisplayText
        End Get
        Set(ByVal iValue As String)
            mDisplayText = iValue
        End Set
    End Property

    Public Property ShortText As String Implements ISelTexts.ShortText
    Public Property MediumText As String Implements ISelTexts.MediumText
    Public Property LongText As String Implements ISelTexts.LongText
#End Region

#Region "Display and permissions"
    Public Property Visible As Boolean = True Implements ISelAttribute.Visible
    Public Property Position As Integer Implements ISelAttribute.Position
    Public Property AllowValues As Boolean = True Implements ISelAttribute.AllowValues
    Public Property AllowValueHelp As Boolean = True Implements ISelAttribute.AllowValueHelp
    Public Property AllowExcludeOption As Boolean Implements ISelAttribute.AllowExcludeOption

    ''' <summary>True once the description has been loaded from a value source.</summary>
    Public Property MetaDataLoaded As Boolean Implements ISelAttribute.MetaDataLoaded
    Public Property PresentationType As SELTPresentation Implements ISelAttribute.PresentationType

    ''' <summary>The user's choice; Default means the attribute's own PresentationType.</summary>
    Public Property UserSetPresentationType As SELTPresentation Implements ISelAttribute.UserSetPresentationType
#End Region

#Region "Operators"
    ''' <summary>Allows selections in iFormat with the given operators.</summary>
    Public Sub SetAllowedOperators(ByVal iFormat As SELTPresFormat, ByVal iOperators As SelAllowedOperators)
        mAllowedOperators(iFormat) = iOperators
    End Sub

    Public Function SupportsSelectionOperators(ByVal iFormat As SELTPresFormat) As Boolean Implements ISelAttribute.SupportsSelectionOperators
        Return mAllowedOperators.ContainsKey(iFormat)
    End Function

    Public Function GetAllowedOperators(ByVal iFormat As SELTPresFormat) As SelAllowedOperators Implements ISelAttribute.GetAllowedOperators
        Dim lOperators As SelAllowedOperators = Nothing
        If mAllowedOperators.TryGetValue(iFormat, lOperators) Then
            Return lOperators
        End If
        Return New SelAllowedOperators
    End Function
#End Region

End Class

''' <summary>
''' The attributes of a characteristic in display order, reached by technical name.
''' </summary>
Public Class SelAttributes
    Implements ISelAttributes

    Private mAttributes As New List(Of ISelAttribute)

    ''' <summary>The attribute with this technical name, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal iTechName As String) As ISelAttribute Implements ISelAttributes.Item
        Get
            For Each lAttribute As ISelAttribute In mAttributes
                If lAttribute.TechName = iTechName Then
                    Return lAttribute
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Function Contains(ByVal iTechName As String) As Boolean Implements ISelAttributes.Contains
        Return Item(iTechName) IsNot Nothing
    End Function

    Public Sub Add(ByVal iAttribute As ISelAttribute)
        mAttributes.Add(iAttribute)
    End Sub

    Public Sub Insert(ByVal iIndex As Integer, ByVal iAttribute As ISelAttribute) Implements ISelAttributes.Insert
        mAttributes.Insert(iIndex, iAttribute)
    End Sub

    Public Sub Remove(ByVal iAttribute As ISelAttribute) Implements ISelAttributes.Remove
        mAttributes.Remove(iAttribute)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return mAttributes.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal iArray As Array, ByVal iIndex As Integer) Implements ICollection.CopyTo
        CType(mAttributes, ICollection).CopyTo(iArray, iIndex)
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return CType(mAttributes, ICollection).SyncRoot
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mAttributes.GetEnumerator()
    End Function

End Class
