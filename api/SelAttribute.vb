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
    Private mShortText As String
    Private mMediumText As String
    Private mLongText As String
    Private mVisible As Boolean = True
    Private mPosition As Integer
    Private mAllowValues As Boolean = True
    Private mAllowValueHelp As Boolean = True
    Private mAllowExcludeOption As Boolean
    Private mMetaDataLoaded As Boolean
    Private mPresentationType As SELTPresentation
    Private mUserSetPresentationType As SELTPresentation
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

    Public Property ShortText() As String Implements ISelTexts.ShortText
        Get
            Return mShortText
        End Get
        Set(ByVal iValue As String)
            mShortText = iValue
        End Set
    End Property

    Public Property MediumText() As String Implements ISelTexts.MediumText
        Get
            Return mMediumText
        End Get
        Set(ByVal iValue As String)
            mMediumText = iValue
        End Set
    End Property

    Public Property LongText() As String Implements ISelTexts.LongText
        Get
            Return mLongText
        End Get
        Set(ByVal iValue As String)
            mLongText = iValue
        End Set
    End Property
#End Region

#Region "Display and permissions"
    Public Property Visible() As Boolean Implements ISelAttribute.Visible
        Get
            Return mVisible
        End Get
        Set(ByVal iValue As Boolean)
            mVisible = iValue
        End Set
    End Property

    Public Property Position() As Integer Implements ISelAttribute.Position
        Get
            Return mPosition
        End Get
        Set(ByVal iValue As Integer)
            mPosition = iValue
        End Set
    End Property

    Public Property AllowValues() As Boolean Implements ISelAttribute.AllowValues
        Get
            Return mAllowValues
        End Get
        Set(ByVal iValue As Boolean)
            mAllowValues = iValue
        End Set
    End Property

    Public Property AllowValueHelp() As Boolean Implements ISelAttribute.AllowValueHelp
        Get
            Return mAllowValueHelp
        End Get
        Set(ByVal iValue As Boolean)
            mAllowValueHelp = iValue
        End Set
    End Property

    Public Property AllowExcludeOption() As Boolean Implements ISelAttribute.AllowExcludeOption
        Get
            Return mAllowExcludeOption
        End Get
        Set(ByVal iValue As Boolean)
            mAllowExcludeOption = iValue
        End Set
    End Property

    ''' <summary>True once the description has been loaded from a value source.</summary>
    Public Property MetaDataLoaded() As Boolean Implements ISelAttribute.MetaDataLoaded
        Get
            Return mMetaDataLoaded
        End Get
        Set(ByVal iValue As Boolean)
            mMetaDataLoaded = iValue
        End Set
    End Property

    Public Property PresentationType() As SELTPresentation Implements ISelAttribute.PresentationType
        Get
            Return mPresentationType
        End Get
        Set(ByVal iValue As SELTPresentation)
            mPresentationType = iValue
        End Set
    End Property

    ''' <summary>The user's choice; Default means the attribute's own PresentationType.</summary>
    Public Property UserSetPresentationType() As SELTPresentation Implements ISelAttribute.UserSetPresentationType
        Get
            Return mUserSetPresentationType
        End Get
        Set(ByVal iValue As SELTPresentation)
            mUserSetPresentationType = iValue
        End Set
    End Property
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
