Option Strict On
Option Explicit On

''' <summary>
''' What a selector works on: the characteristic (SelectionObject), where its values come from
''' (ValueSource), the values chosen so far and how the selector behaves.
''' </summary>
Public Interface ISelContext
    ReadOnly Property SelectionObject() As ISelInfoObject
    Property ValueSource() As ISelGetMetaData
    Property ExecutionMode() As SELTExecutionMode
    Property SelectorType() As SELTSelectorType
    Property DisplayFormat() As SELTPresentation
    Property Selections() As ISelFullSelectedValues
    Property AllowContainsPattern() As Boolean
    Property AllowExternalInput() As Boolean
    Property AllowExpandCollapse() As Boolean
End Interface

''' <summary>
''' The texts of a value, an attribute or a hierarchy node.
''' </summary>
Public Interface ISelTexts
    ReadOnly Property DisplayText() As String
    ReadOnly Property ShortText() As String
    ReadOnly Property MediumText() As String
    ReadOnly Property LongText() As String
End Interface

''' <summary>
''' An attribute of a characteristic; the characteristic itself is one too (ISelInfoObject).
''' </summary>
Public Interface ISelAttribute
    ReadOnly Property TechName() As String
    ReadOnly Property DisplayText() As String
    Property Visible() As Boolean
    Property Position() As Integer
    Property AllowValues() As Boolean
    Property AllowValueHelp() As Boolean
    Property AllowExcludeOption() As Boolean
    Property MetaDataLoaded() As Boolean
    ReadOnly Property PresentationType() As SELTPresentation
    Property UserSetPresentationType() As SELTPresentation
    ''' <summary>True when selections on this attribute may be made in the given format.</summary>
    Function SupportsSelectionOperators(ByVal iFormat As SELTPresFormat) As Boolean
    ''' <summary>The operators allowed in the given format (all False when none are).</summary>
    Function GetAllowedOperators(ByVal iFormat As SELTPresFormat) As SelAllowedOperators
End Interface

''' <summary>
''' The attributes of a characteristic in display order, reached by technical name.
''' </summary>
Public Interface ISelAttributes
    Inherits ICollection
    Default ReadOnly Property Item(ByVal iTechName As String) As ISelAttribute
    Function Contains(ByVal iTechName As String) As Boolean
    Sub Remove(ByVal iAttribute As ISelAttribute)
    Sub Insert(ByVal iIndex As Integer, ByVal iAttribute As ISelAttribute)
End Interface

''' <summary>
''' The characteristic (info object) values are selected for, with its hierarchies, attributes,
''' what may be selected and the user's settings.
''' </summary>
Public Interface ISelInfoObject
    Inherits ISelAttribute

#Region "What may be selected"
    Property ValueMultiplicity() As SELTMultiplicity
    Property RangeMultiplicity() As SELTMultiplicity
    Property HierMultiplicity() As SELTMultiplicity
    Property AllowVariables() As Boolean
    Property AllowHistory() As Boolean
    Property AllowFavourites() As Boolean
    Property AllowSettings() As Boolean
    Property AllowRestrictions() As Boolean
    Property AllowVariableMaintenance() As Boolean
    ReadOnly Property AllowVariableOffset() As Boolean
    ReadOnly Property AllowHierarchies() As Boolean
    ReadOnly Property AllowHierarchyVariables() As Boolean
    ReadOnly Property AllowOnlyHierarchies() As Boolean
    ReadOnly Property AllowDirectInput() As Boolean
    ReadOnly Property AllowLowerCase() As Boolean
    ReadOnly Property IsTempHierJoinAllowed() As Boolean
    ReadOnly Property IsInVariableScreen() As Boolean
    Property ShowOnlyAuthorizedValues() As Boolean
    Property UserEntryInInternalFormat() As Boolean
#End Region

#Region "Hierarchies and attributes"
    Property IsHierarchyActive() As Boolean
    Property ActiveHierarchy() As ISelHierarchy
    ReadOnly Property PresentationHierarchy() As ISelHierarchy
    ReadOnly Property Hierarchies() As ISelHierarchies
    ReadOnly Property Attributes() As ISelAttributes
    Property SelectionConditions() As ISelSelectionConditions
#End Region

#Region "Kind of characteristic"
    ReadOnly Property IsCompoundCharacteristic() As Boolean
    Property UseConcatenatedValue() As Boolean
    ReadOnly Property IsTimeDependent() As Boolean
    ReadOnly Property IsStructureTimeDependent() As Boolean
    ReadOnly Property IsVersionDependent() As Boolean
    ReadOnly Property IsDate() As Boolean
    ReadOnly Property IsVersion() As Boolean
    ReadOnly Property BaseCharName() As String
    ReadOnly Property DataType() As String
    Property InfoProviderName() As String
    Property SessionHandle() As Object
    Property VHParameters() As Object
#End Region

#Region "Settings"
    Property ReadMode() As SELTReadMode
    Property UserSetReadMode() As SELTReadMode
    ReadOnly Property AllowedReadModes() As SELTReadMode()
    Property TextType() As SELTTextType
    ReadOnly Property AllowedTextTypes() As SelAllowedTextTypes
    Property StartMode() As SELTStartMode
    Property MaxRows() As Integer
#End Region

#Region "Variables"
    Property VariableType() As SELTVariableType
    Property VariableEditor() As ISelVariableEditor
#End Region

End Interface
