Option Strict On
Option Explicit On

''' <summary>
''' Loads the description of a characteristic.
''' </summary>
Public Interface ISelDataProvider
    ''' <summary>Fills iInfoObject; OKNotAllLoaded asks the caller to let the default source fill the rest.</summary>
    Function LoadInfoObject(ByVal iTechName As String, ByVal iInfoObject As ISelInfoObject) As SELTProcessResult
    ''' <summary>Fills iHierarchies with the hierarchies of the characteristic.</summary>
    Function LoadHierarchies(ByVal iTechName As String, ByVal iHierarchies As ISelHierarchies) As SELTProcessResult
    ''' <summary>Applies the saved user settings to iInfoObject.</summary>
    Sub LoadSettings(ByVal iInfoObject As ISelInfoObject)
End Interface

''' <summary>
''' A value source: says which services it offers itself, loads values, hierarchy nodes,
''' variables and personal values into its properties, and validates entries.
''' </summary>
Public Interface ISelGetMetaData
    Inherits ISelDataProvider

#Region "Services"
    ReadOnly Property SupportsVariables() As SELTSupport
    ReadOnly Property SupportsValidations() As SELTSupport
    ReadOnly Property SupportsSearch() As SELTSupport
    ReadOnly Property SupportsHierNodes() As SELTSupport
    ReadOnly Property SupportsValues() As SELTSupport
    ReadOnly Property SupportsHistory() As SELTSupport
    ReadOnly Property SupportsHierHistory() As SELTSupport
    ReadOnly Property SupportsSettings() As SELTSupport
    ReadOnly Property SupportsContextFreeVariableConversion() As SELTSupport
#End Region

#Region "Loaded data (Nothing until loaded)"
    ReadOnly Property Variables() As ISelVariables
    ReadOnly Property Values() As ISelSelectionValues
    ReadOnly Property SearchResults() As ISelSelectionValues
    ReadOnly Property HierSearchResults() As ISelSelectionValues
    ReadOnly Property HierNodeValues() As ISelHierNodeValues
    ReadOnly Property History() As ISelPersonalValues
    ReadOnly Property HierHistory() As ISelPersonalValues
    ReadOnly Property Favourites() As ISelPersonalValues
#End Region

#Region "Loading and saving"
    Sub LoadVariables(ByVal iInfoObject As ISelInfoObject)
    Sub LoadValues(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean)
    Sub LoadSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean)
    Sub LoadHierSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iHierarchy As ISelHierarchy)
    Sub LoadHierNodes(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iConditions As ISelHierSelectionConditions, ByVal iAllLevels As Boolean, ByVal iWithLeaves As Boolean)
    ''' <summary>Loads the children of iParent into iParent.Children.</summary>
    Sub LoadChildNodes(ByVal iInfoObject As ISelInfoObject, ByVal iParent As ISelHierNodeValue, ByVal iConditions As ISelHierSelectionConditions, ByVal iHierarchy As ISelHierarchy)
    Sub LoadHistory(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iAllowContainsPattern As Boolean)
    Sub LoadHierHistory(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iFilter As SelPersFilterCondition())
    Sub SaveHistory(ByVal iInfoObject As ISelInfoObject)
    Sub LoadFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String)
    Function LoadFavouriteChildren(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iValueSetId As String) As ISelPersonalValues
    Sub SaveUserFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iValues As ISelPersonalValues, ByVal iKey As String, ByVal iText As String)
    Sub DeleteFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String, ByVal iValueSetId As String)
    Sub SaveSettings(ByVal iInfoObject As ISelInfoObject)
#End Region

#Region "Validation"
    ''' <summary>Parses and checks typed input; valid and invalid values and a message come back.</summary>
    Sub ValidateInputString(ByVal iInput As String, ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByRef cValidValues As ISelFullSelectedValues, ByRef cInvalidValues As ISelFullSelectedValues, ByRef cMessage As String)
    ''' <summary>Checks the values of cValues and completes them in place.</summary>
    Sub ValidateHierSelections(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal cValues As ISelFullSelectedValues)
    ''' <summary>Replaces variables by the values they stand for.</summary>
    Sub GetValuesForVariables(ByVal iInfoObject As ISelInfoObject, ByVal iVariables As ISelVariables, ByRef cValues As ISelFullSelectedValues)
#End Region

End Interface

''' <summary>
''' A variable (a placeholder filled when the report runs).
''' </summary>
Public Interface ISelVariable
    ReadOnly Property Uid() As String
    ReadOnly Property TechName() As String
    ReadOnly Property DisplayText() As String
    ReadOnly Property LongText() As String
    ReadOnly Property VariableType() As SELTVariableType
    ReadOnly Property ParameterSelection() As SELTParameterSelection
    ReadOnly Property IsDate() As Boolean
    ReadOnly Property IsVersion() As Boolean
    ReadOnly Property IsContextFree() As Boolean
End Interface

''' <summary>
''' Variables in order, reached also by technical name.
''' </summary>
Public Interface ISelVariables
    Inherits IEnumerable
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelVariable
    Default ReadOnly Property Item(ByVal iTechName As String) As ISelVariable
    Sub Add(ByVal iVariable As ISelVariable)
    Sub Clear()
    ''' <summary>A new, empty collection of the same kind.</summary>
    Function CreateVariables() As ISelVariables
End Interface

''' <summary>
''' The host's editor for variables.
''' </summary>
Public Interface ISelVariableEditor
    Sub SetRestrictions(ByVal iRestrictTypes As Boolean, ByVal iRestrictInfoObject As Boolean)
    Sub NewVariable(ByVal iVariableType As SELTVariableType, ByVal iInfoObjectName As String, ByVal iIsFilterArea As Boolean)
    Sub EditVariableByUID(ByVal iUid As String)
    Function DeleteVariableByUID(ByVal iUid As String) As Boolean
    Sub GetEditorResult(ByRef cUid As String, ByRef cTechName As String, ByRef cVariableType As SELTVariableType, ByRef cLongText As String, ByRef cIsContextFree As Boolean, ByRef cParameterSelection As SELTParameterSelection, ByRef cIsDate As Boolean, ByRef cIsVersion As Boolean)
End Interface

''' <summary>
''' A hierarchy of a characteristic. Dates are internal (yyyyMMdd) in DateTo, external in
''' DateToExt.
''' </summary>
Public Interface ISelHierarchy
    ReadOnly Property TechName() As String
    ReadOnly Property DisplayText() As String
    ReadOnly Property Version() As String
    Property DateTo() As String
    Property DateToExt() As String
    Property TempHierValue() As String
    Property UseKeyDate() As Boolean
    Property HierSID() As String
    Property TextDate() As String
End Interface

''' <summary>
''' The hierarchies of a characteristic.
''' </summary>
Public Interface ISelHierarchies
    Inherits IEnumerable
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelHierarchy
End Interface

''' <summary>
''' A node of a hierarchy. NodeKey identifies it in its hierarchy, TechName names it.
''' </summary>
Public Interface ISelHierNodeValue
    ReadOnly Property TechName() As String
    ReadOnly Property NodeKey() As String
    ReadOnly Property ParentKey() As String
    ReadOnly Property HasChildren() As Boolean
    ReadOnly Property Children() As ISelHierNodeValues
End Interface

''' <summary>
''' Nodes of a hierarchy level.
''' </summary>
Public Interface ISelHierNodeValues
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelHierNodeValue
End Interface
