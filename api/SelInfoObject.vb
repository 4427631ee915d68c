Option Strict On
Option Explicit On

''' <summary>
''' A characteristic (info object): what may be selected for it, its hierarchies and attributes,
''' the kind of its values and the user's settings. A new info object knows only its name; a
''' value source's LoadInfoObject fills in the rest. Until then it allows values and value help
''' and reads all values (MaxRows -1).
''' </summary>
Public Class SelInfoObject
    Inherits SelAttribute
    Implements ISelInfoObject

#Region "Member fields"
    Private mValueMultiplicity As SELTMultiplicity
    Private mRangeMultiplicity As SELTMultiplicity
    Private mHierMultiplicity As SELTMultiplicity
    Private mAllowVariables As Boolean
    Private mAllowHistory As Boolean
    Private mAllowFavourites As Boolean
    Private mAllowSettings As Boolean
    Private mAllowRestrictions As Boolean
    Private mAllowVariableMaintenance As Boolean
    Private mAllowVariableOffset As Boolean
    Private mAllowHierarchies As Boolean
    Private mAllowHierarchyVariables As Boolean
    Private mAllowOnlyHierarchies As Boolean
    Private mAllowDirectInput As Boolean
    Private mAllowLowerCase As Boolean
    Private mIsTempHierJoinAllowed As Boolean
    Private mIsInVariableScreen As Boolean
    Private mShowOnlyAuthorizedValues As Boolean
    Private mUserEntryInInternalFormat As Boolean
    Private mIsHierarchyActive As Boolean
    Private mActiveHierarchy As ISelHierarchy
    Private mPresentationHierarchy As ISelHierarchy
    Private mSelectionConditions As ISelSelectionConditions
    Private mIsCompoundCharacteristic As Boolean
    Private mUseConcatenatedValue As Boolean
    Private mIsTimeDependent As Boolean
    Private mIsStructureTimeDependent As Boolean
    Private mIsVersionDependent As Boolean
    Private mIsDate As Boolean
    Private mIsVersion As Boolean
    Private mBaseCharName As String
    Private mDataType As String
    Private mInfoProviderName As String
    Private mSessionHandle As Object
    Private mVHParameters As Object
    Private mReadMode As SELTReadMode
    Private mUserSetReadMode As SELTReadMode
    Private mAllowedReadModes As SELTReadMode()
    Private mTextType As SELTTextType
    Private mStartMode As SELTStartMode
    Private mMaxRows As Integer = -1
    Private mVariableType As SELTVariableType
    Private mVariableEditor As ISelVariableEditor
    Private mHierarchies As New SelHierarchies
    Private mAttributes As New SelAttributes
    Private mAllowedTextTypes As New SelAllowedTextTypes
#End Region

    Public Sub New(ByVal iTechName As String)
        MyBase.New(iTechName)
        mSelectionConditions = New SelSelectionConditions(iTechName)
    End Sub

#Region "What may be selected"
    Public Property ValueMultiplicity() As SELTMultiplicity Implements ISelInfoObject.ValueMultiplicity
        Get
            Return mValueMultiplicity
        End Get
        Set(ByVal iValue As SELTMultiplicity)
            mValueMultiplicity = iValue
        End Set
    End Property

    Public Property RangeMultiplicity() As SELTMultiplicity Implements ISelInfoObject.RangeMultiplicity
        Get
            Return mRangeMultiplicity
        End Get
        Set(ByVal iValue As SELTMultiplicity)
            mRangeMultiplicity = iValue
        End Set
    End Property

    Public Property HierMultiplicity() As SELTMultiplicity Implements ISelInfoObject.HierMultiplicity
        Get
            Return mHierMultiplicity
        End Get
        Set(ByVal iValue As SELTMultiplicity)
            mHierMultiplicity = iValue
        End Set
    End Property

    Public Property AllowVariables() As Boolean Implements ISelInfoObject.AllowVariables
        Get
            Return mAllowVariables
        End Get
        Set(ByVal iValue As Boolean)
            mAllowVariables = iValue
        End Set
    End Property

    Public Property AllowHistory() As Boolean Implements ISelInfoObject.AllowHistory
        Get
            Return mAllowHistory
        End Get
        Set(ByVal iValue As Boolean)
            mAllowHistory = iValue
        End Set
    End Property

    Public Property AllowFavourites() As Boolean Implements ISelInfoObject.AllowFavourites
        Get
            Return mAllowFavourites
        End Get
        Set(ByVal iValue As Boolean)
            mAllowFavourites = iValue
        End Set
    End Property

    Public Property AllowSettings() As Boolean Implements ISelInfoObject.AllowSettings
        Get
            Return mAllowSettings
        End Get
        Set(ByVal iValue As Boolean)
            mAllowSettings = iValue
        End Set
    End Property

    Public Property AllowRestrictions() As Boolean Implements ISelInfoObject.AllowRestrictions
        Get
            Return mAllowRestrictions
        End Get
        Set(ByVal iValue As Boolean)
            mAllowRestrictions = iValue
        End Set
    End Property

    Public Property AllowVariableMaintenance() As Boolean Implements ISelInfoObject.AllowVariableMaintenance
        Get
            Return mAllowVariableMaintenance
        End Get
        Set(ByVal iValue As Boolean)
            mAllowVariableMaintenance = iValue
        End Set
    End Property

    Public Property AllowVariableOffset() As Boolean Implements ISelInfoObject.AllowVariableOffset
        Get
            Return mAllowVariableOffset
        End Get
        Set(ByVal iValue As Boolean)
            mAllowVariableOffset = iValue
        End Set
    End Property

    Public Property AllowHierarchies() As Boolean Implements ISelInfoObject.AllowHierarchies
        Get
            Return mAllowHierarchies
        End Get
        Set(ByVal iValue As Boolean)
            mAllowHierarchies = iValue
        End Set
    End Property

    Public Property AllowHierarchyVariables() As Boolean Implements ISelInfoObject.AllowHierarchyVariables
        Get
            Return mAllowHierarchyVariables
        End Get
        Set(ByVal iValue As Boolean)
            mAllowHierarchyVariables = iValue
        End Set
    End Property

    Public Property AllowOnlyHierarchies() As Boolean Implements ISelInfoObject.AllowOnlyHierarchies
        Get
            Return mAllowOnlyHierarchies
        End Get
        Set(ByVal iValue As Boolean)
            mAllowOnlyHierarchies = iValue
        End Set
    End Property

    Public Property AllowDirectInput() As Boolean Implements ISelInfoObject.AllowDirectInput
        Get
            Return mAllowDirectInput
        End Get
        Set(ByVal iValue As Boolean)
            mAllowDirectInput = iValue
        End Set
    End Property

    Public Property AllowLowerCase() As Boolean Implements ISelInfoObject.AllowLowerCase
        Get
            Return mAllowLowerCase
        End Get
        Set(ByVal iValue As Boolean)
            mAllowLowerCase = iValue
        End Set
    End Property

    Public Property IsTempHierJoinAllowed() As Boolean Implements ISelInfoObject.IsTempHierJoinAllowed
        Get
            Return mIsTempHierJoinAllowed
        End Get
        Set(ByVal iValue As Boolean)
            mIsTempHierJoinAllowed = iValue
        End Set
    End Property

    Public Property IsInVariableScreen() As Boolean Implements ISelInfoObject.IsInVariableScreen
        Get
            Return mIsInVariableScreen
        End Get
        Set(ByVal iValue As Boolean)
            mIsInVariableScreen = iValue
        End Set
    End Property

    Public Property ShowOnlyAuthorizedValues() As Boolean Implements ISelInfoObject.ShowOnlyAuthorizedValues
        Get
            Return mShowOnlyAuthorizedValues
        End Get
        Set(ByVal iValue As Boolean)
            mShowOnlyAuthorizedValues = iValue
        End Set
    End Property

    ''' <summary>True when typed entries are internal values, not external ones.</summary>
    Public Property UserEntryInInternalFormat() As Boolean Implements ISelInfoObject.UserEntryInInternalFormat
        Get
            Return mUserEntryInInternalFormat
        End Get
        Set(ByVal iValue As Boolean)
            mUserEntryInInternalFormat = iValue
        End Set
    End Property

#End Region

#Region "Hierarchies and attributes"
    Public Property IsHierarchyActive() As Boolean Implements ISelInfoObject.IsHierarchyActive
        Get
            Return mIsHierarchyActive
        End Get
        Set(ByVal iValue As Boolean)
            mIsHierarchyActive = iValue
        End Set
    End Property

    ''' <summary>The hierarchy selections are made in while IsHierarchyActive.</summary>
    Public Property ActiveHierarchy() As ISelHierarchy Implements ISelInfoObject.ActiveHierarchy
        Get
            Return mActiveHierarchy
        End Get
        Set(ByVal iValue As ISelHierarchy)
            mActiveHierarchy = iValue
        End Set
    End Property

    Public Property PresentationHierarchy() As ISelHierarchy Implements ISelInfoObject.PresentationHierarchy
        Get
            Return mPresentationHierarchy
        End Get
        Set(ByVal iValue As ISelHierarchy)
            mPresentationHierarchy = iValue
        End Set
    End Property

    ''' <summary>Restrictions applied when values are read.</summary>
    Public Property SelectionConditions() As ISelSelectionConditions Implements ISelInfoObject.SelectionConditions
        Get
            Return mSelectionConditions
        End Get
        Set(ByVal iValue As ISelSelectionConditions)
            mSelectionConditions = iValue
        End Set
    End Property

#End Region

#Region "Kind of characteristic"
    Public Property IsCompoundCharacteristic() As Boolean Implements ISelInfoObject.IsCompoundCharacteristic
        Get
            Return mIsCompoundCharacteristic
        End Get
        Set(ByVal iValue As Boolean)
            mIsCompoundCharacteristic = iValue
        End Set
    End Property

    Public Property UseConcatenatedValue() As Boolean Implements ISelInfoObject.UseConcatenatedValue
        Get
            Return mUseConcatenatedValue
        End Get
        Set(ByVal iValue As Boolean)
            mUseConcatenatedValue = iValue
        End Set
    End Property

    Public Property IsTimeDependent() As Boolean Implements ISelInfoObject.IsTimeDependent
        Get
            Return mIsTimeDependent
        End Get
        Set(ByVal iValue As Boolean)
            mIsTimeDependent = iValue
        End Set
    End Property

    Public Property IsStructureTimeDependent() As Boolean Implements ISelInfoObject.IsStructureTimeDependent
        Get
            Return mIsStructureTimeDependent
        End Get
        Set(ByVal iValue As Boolean)
            mIsStructureTimeDependent = iValue
        End Set
    End Property

    Public Property IsVersionDependent() As Boolean Implements ISelInfoObject.IsVersionDependent
        Get
            Return mIsVersionDependent
        End Get
        Set(ByVal iValue As Boolean)
            mIsVersionDependent = iValue
        End Set
    End Property

    Public Property IsDate() As Boolean Implements ISelInfoObject.IsDate
        Get
            Return mIsDate
        End Get
        Set(ByVal iValue As Boolean)
            mIsDate = iValue
        End Set
    End Property

    Public Property IsVersion() As Boolean Implements ISelInfoObject.IsVersion
        Get
            Return mIsVersion
        End Get
        Set(ByVal iValue As Boolean)
            mIsVersion = iValue
        End Set
    End Property

    Public Property BaseCharName() As String Implements ISelInfoObject.BaseCharName
        Get
            Return mBaseCharName
        End Get
        Set(ByVal iValue As String)
            mBaseCharName = iValue
        End Set
    End Property

    ''' <summary>The data type of the values, e.g. CHAR or NUMC.</summary>
    Public Property DataType() As String Implements ISelInfoObject.DataType
        Get
            Return mDataType
        End Get
        Set(ByVal iValue As String)
            mDataType = iValue
        End Set
    End Property

    Public Property InfoProviderName() As String Implements ISelInfoObject.InfoProviderName
        Get
            Return mInfoProviderName
        End Get
        Set(ByVal iValue As String)
            mInfoProviderName = iValue
        End Set
    End Property

    Public Property SessionHandle() As Object Implements ISelInfoObject.SessionHandle
        Get
            Return mSessionHandle
        End Get
        Set(ByVal iValue As Object)
            mSessionHandle = iValue
        End Set
    End Property

    Public Property VHParameters() As Object Implements ISelInfoObject.VHParameters
        Get
            Return mVHParameters
        End Get
        Set(ByVal iValue As Object)
            mVHParameters = iValue
        End Set
    End Property

#End Region

#Region "Settings"
    Public Property ReadMode() As SELTReadMode Implements ISelInfoObject.ReadMode
        Get
            Return mReadMode
        End Get
        Set(ByVal iValue As SELTReadMode)
            mReadMode = iValue
        End Set
    End Property

    Public Property UserSetReadMode() As SELTReadMode Implements ISelInfoObject.UserSetReadMode
        Get
            Return mUserSetReadMode
        End Get
        Set(ByVal iValue As SELTReadMode)
            mUserSetReadMode = iValue
        End Set
    End Property

    ''' <summary>The read modes the user may choose; Nothing when none are named.</summary>
    Public Property AllowedReadModes() As SELTReadMode() Implements ISelInfoObject.AllowedReadModes
        Get
            Return mAllowedReadModes
        End Get
        Set(ByVal iValue As SELTReadMode())
            mAllowedReadModes = iValue
        End Set
    End Property

    Public Property TextType() As SELTTextType Implements ISelInfoObject.TextType
        Get
            Return mTextType
        End Get
        Set(ByVal iValue As SELTTextType)
            mTextType = iValue
        End Set
    End Property

    Public Property StartMode() As SELTStartMode Implements ISelInfoObject.StartMode
        Get
            Return mStartMode
        End Get
        Set(ByVal iValue As SELTStartMode)
            mStartMode = iValue
        End Set
    End Property

    ''' <summary>Most values to read; a negative number means all.</summary>
    Public Property MaxRows() As Integer Implements ISelInfoObject.MaxRows
        Get
            Return mMaxRows
        End Get
        Set(ByVal iValue As Integer)
            mMaxRows = iValue
        End Set
    End Property

#End Region

#Region "Variables"
    Public Property VariableType() As SELTVariableType Implements ISelInfoObject.VariableType
        Get
            Return mVariableType
        End Get
        Set(ByVal iValue As SELTVariableType)
            mVariableType = iValue
        End Set
    End Property

    Public Property VariableEditor() As ISelVariableEditor Implements ISelInfoObject.VariableEditor
        Get
            Return mVariableEditor
        End Get
        Set(ByVal iValue As ISelVariableEditor)
            mVariableEditor = iValue
        End Set
    End Property

#End Region

#Region "Collections"
    ''' <summary>The hierarchies of the characteristic, filled by LoadHierarchies.</summary>
    Public ReadOnly Property Hierarchies() As ISelHierarchies Implements ISelInfoObject.Hierarchies
        Get
            Return mHierarchies
        End Get
    End Property

    Public ReadOnly Property Attributes() As ISelAttributes Implements ISelInfoObject.Attributes
        Get
            Return mAttributes
        End Get
    End Property

    Public ReadOnly Property AllowedTextTypes() As SelAllowedTextTypes Implements ISelInfoObject.AllowedTextTypes
        Get
            Return mAllowedTextTypes
        End Get
    End Property
#End Region

End Class
