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
    Private mHierarchies As New SelHierarchies
    Private mAttributes As New SelAttributes
    Private mAllowedTextTypes As New SelAllowedTextTypes
#End Region

    Public Sub New(ByVal iTechName As String)
        MyBase.New(iTechName)
    End Sub

#Region "What may be selected"
    Public Property ValueMultiplicity As SELTMultiplicity Implements ISelInfoObject.ValueMultiplicity
    Public Property RangeMultiplicity As SELTMultiplicity Implements ISelInfoObject.RangeMultiplicity
    Public Property HierMultiplicity As SELTMultiplicity Implements ISelInfoObject.HierMultiplicity
    Public Property AllowVariables As Boolean Implements ISelInfoObject.AllowVariables
    Public Property AllowHistory As Boolean Implements ISelInfoObject.AllowHistory
    Public Property AllowFavourites As Boolean Implements ISelInfoObject.AllowFavourites
    Public Property AllowSettings As Boolean Implements ISelInfoObject.AllowSettings
    Public Property AllowRestrictions As Boolean Implements ISelInfoObject.AllowRestrictions
    Public Property AllowVariableMaintenance As Boolean Implements ISelInfoObject.AllowVariableMaintenance
    Public Property AllowVariableOffset As Boolean Implements ISelInfoObject.AllowVariableOffset
    Public Property AllowHierarchies As Boolean Implements ISelInfoObject.AllowHierarchies
    Public Property AllowHierarchyVariables As Boolean Implements ISelInfoObject.AllowHierarchyVariables
    Public Property AllowOnlyHierarchies As Boolean Implements ISelInfoObject.AllowOnlyHierarchies
    Public Property AllowDirectInput As Boolean Implements ISelInfoObject.AllowDirectInput
    Public Property AllowLowerCase As Boolean Implements ISelInfoObject.AllowLowerCase
    Public Property IsTempHierJoinAllowed As Boolean Implements ISelInfoObject.IsTempHierJoinAllowed
    Public Property IsInVariableScreen As Boolean Implements ISelInfoObject.IsInVariableScreen
    Public Property ShowOnlyAuthorizedValues As Boolean Implements ISelInfoObject.ShowOnlyAuthorizedValues

    ''' <summary>True when typed entries are internal values, not external ones.</summary>
    Public Property UserEntryInInternalFormat As Boolean Implements ISelInfoObject.UserEntryInInternalFormat

#End Region

#Region "Hierarchies and attributes"
    Public Property IsHierarchyActive As Boolean Implements ISelInfoObject.IsHierarchyActive

    ''' <summary>The hierarchy selections are made in while IsHierarchyActive.</summary>
    Public Property ActiveHierarchy As ISelHierarchy Implements ISelInfoObject.ActiveHierarchy
    Public Property PresentationHierarchy As ISelHierarchy Implements ISelInfoObject.PresentationHierarchy

    ''' <summary>Restrictions applied when values are read.</summary>
    Public Property SelectionConditions As ISelSelectionConditions = New SelSelectionConditions("") Implements ISelInfoObject.SelectionConditions

#End Region

#Region "Kind of characteristic"
    Public Property IsCompoundCharacteristic As Boolean Implements ISelInfoObject.IsCompoundCharacteristic
    Public Property UseConcatenatedValue As Boolean Implements ISelInfoObject.UseConcatenatedValue
    Public Property IsTimeDependent As Boolean Implements ISelInfoObject.IsTimeDependent
    Public Property IsStructureTimeDependent As Boolean Implements ISelInfoObject.IsStructureTimeDependent
    Public Property IsVersionDependent As Boolean Implements ISelInfoObject.IsVersionDependent
    Public Property IsDate As Boolean Implements ISelInfoObject.IsDate
    Public Property IsVersion As Boolean Implements ISelInfoObject.IsVersion
    Public Property BaseCharName As String Implements ISelInfoObject.BaseCharName

    ''' <summary>The data type of the values, e.g. CHAR or NUMC.</summary>
    Public Property DataType As String Implements ISelInfoObject.DataType
    Public Property InfoProviderName As String Implements ISelInfoObject.InfoProviderName
    Public Property SessionHandle As Object Implements ISelInfoObject.SessionHandle
    Public Property VHParameters As Object Implements ISelInfoObject.VHParameters

#End Region

#Region "Settings"
    Public Property ReadMode As SELTReadMode Implements ISelInfoObject.ReadMode
    Public Property UserSetReadMode As SELTReadMode Implements ISelInfoObject.UserSetReadMode

    ''' <summary>The read modes the user may choose; Nothing when none are named.</summary>
    Public Property AllowedReadModes As SELTReadMode() Implements ISelInfoObject.AllowedReadModes
    Public Property TextType As SELTTextType Implements ISelInfoObject.TextType
    Public Property StartMode As SELTStartMode Implements ISelInfoObject.StartMode

    ''' <summary>Most values to read; a negative number means all.</summary>
    Public Property MaxRows As Integer = -1 Implements ISelInfoObject.MaxRows

#End Region

#Region "Variables"
    Public Property VariableType As SELTVariableType Implements ISelInfoObject.VariableType
    Public Property VariableEditor As ISelVariableEditor Implements ISelInfoObject.VariableEditor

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
