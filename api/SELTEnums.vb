Option Strict On
Option Explicit On

' The enumerations of the selector API. The selector's files name one meaning under several
' member names; such names share one value here. Values the files compare as numbers keep
' them (SELTMultiplicity, SELTProcessResult).

''' <summary>
''' Who asks SELContextFactory for a context. BExDialog and SELTCallerBEx both name the
''' selector dialog.
''' </summary>
Public Enum SELTCaller
    Test = 0
    BExDialog = 1
    SELTCallerBEx = 1
End Enum

''' <summary>
''' The mode the host runs the selector in. None and Default mean no particular mode. SELTQuery
''' and Planning name the mode in which entries that fail validation are kept with a warning.
''' </summary>
Public Enum SELTExecutionMode
    None = 0
    [Default] = 0
    VB = 1
    VBOnly = 2
    BW = 3
    SELTQuery = 4
    Planning = 4
    Analyzer = 5
    SELTExecutionModeOLAP = 6
    SELTSearchHelp = 7
    SELTFilter = 8
    RFCDisplay = 9
    ParameterEditor = 10
    OfflineData = 11
    SELCExecutionModeByPassCache = 12
End Enum

''' <summary>
''' What a low, high or hierarchy field of a selected value holds: nothing, a fixed value, a
''' variable, a compound or an entry that could not be parsed.
''' </summary>
Public Enum SELTLowHighFlag
    [Nothing] = 0
    SELTLowHighFlagNone = 0
    SELTNoFlag = 0
    Value = 1
    SELTLowHighFlagSingleValue = 1
    SELTLHFSingleValue = 1
    SingleValue = 1
    [Single] = 1
    SELTLowHigh = 1
    FlagIsHighKey = 1
    Variable = 2
    SELTLowHighFlagVariable = 2
    SELTLHFVariable = 2
    VariablesSelection = 2
    FlagIsBoth = 2
    Compound = 3
    SELCLowHighUnknown = 4
    INCLUDINGHIGH = 4
End Enum

''' <summary>
''' How many values, ranges or hierarchy nodes may be chosen. The files test "> 0" for allowed,
''' so none is 0, single 1 and multiple 2.
''' </summary>
Public Enum SELTMultiplicity
    None = 0
    NoVB = 0
    Undefined = 0
    EmptyValue = 0
    SELCMultiplicityNone = 0
    [Single] = 1
    SELTSingle = 1
    Multiple = 2
    SELTMultiple = 2
    SELTMultiMultiplicity = 2
End Enum

''' <summary>
''' The comparison of a selection. Its values are those of SELTOperatorString, whose names are
''' the operator codes.
''' </summary>
Public Enum SELTOperatorType
    EQ = 0
    EQL = 0
    Equal = 0
    SELTEqual = 0
    SELTOperatorTypeEqual = 0
    SelTOperatorTypeEq = 0
    SELCOperatorTypeEqual = 0
    NE = 1
    NotEqual = 1
    LT = 2
    LessThan = 2
    SELCOperatorTypeLess = 2
    LE = 3
    LessEqual = 3
    SELCOperatorTypeLessVk = 3
    GT = 4
    GreaterThan = 4
    SELCOperatorTypeGreater = 4
    GE = 5
    GreaterEqual = 5
    SELCOperatorTypeGreaterVK = 5
    BT = 6
    Between = 6
    SELCOperatorTypeBetween = 6
    OPERATOR_OPERATOR_TYPE_BETWEEN = 6
    NB = 7
    NotBetween = 7
    CP = 8
    ContainsPattern = 8
    SELTContainsPattern = 8
    SELCOperatorTypeContainingPattern = 8
    stoContainsPattern = 8
    OPERATOR_OPERATOR_TYPE_STANDAD = 10
    OPERATOR_OPERATOR_TYPE_SIGN = 11
End Enum

''' <summary>
''' The operator codes of selections ("EQ", "BT", ...), one name for each SELTOperatorType
''' value; NP (not containing pattern) has no SELTOperatorType name.
''' </summary>
Public Enum SELTOperatorString
    EQ = 0
    NE = 1
    LT = 2
    LE = 3
    GT = 4
    GE = 5
    BT = 6
    NB = 7
    CP = 8
    NP = 9
End Enum

''' <summary>
''' Which values a variable takes. SVAR is a single value, ALL single or several values, INT an
''' interval. The filters of SelUIUtil know SVAR, ALL, INT, LVAR_INT, EXL_MD and Nothing, so the
''' other names share their values.
''' </summary>
Public Enum SELTParameterSelection
    [Nothing] = 0
    SVAR = 1
    [Single] = 1
    SELTUserInputSingleIS = 1
    NotSelected = 1
    ALL = 2
    Multiple = 2
    SELTUserInputMultipleIS = 2
    BothRequired = 2
    INT = 3
    SELCParameterSelectionIntervals = 3
    LVAR_INT = 4
    EXL_MD = 5
    OptionalSingle = 6
End Enum

''' <summary>
''' What a personal value (history or favourite entry) holds. Compound, Selection and ValueSet all
''' name a saved value set, the compound of several selections: SelUIUtil.ToSelectionItem shows
''' Compound as the selection type for multiple selection, and GetFilterConditions asks for it
''' where more than one value may be chosen, as favourites need.
''' </summary>
Public Enum SELTPersValFlag
    Value = 0
    ConcatenatedValue = 1
    Variable = 2
    Hierarchy = 3
    Compound = 4
    Selection = 4
    ValueSet = 4
End Enum

''' <summary>
''' How values are shown. TextAndKey (also KeyText) shows "[key] text", KeyAndText (also
''' TextKey) "text [key]", as SelUIUtil.ToUIDisplayMode maps them.
''' </summary>
Public Enum SELTPresentation
    [Default] = 0
    [Nothing] = 0
    None = 0
    Key = 1
    KeyOnly = 1
    SELTKey = 1
    Text = 2
    TextOnly = 2
    TextAndKey = 3
    KeyText = 3
    KeyAndText = 4
    TextKey = 4
End Enum

''' <summary>
''' The format a search condition or allowed operators refer to.
''' </summary>
Public Enum SELTPresFormat
    SELTPresFormatKey = 0
    SELTPresFormatExt = 1
    SELTPresFormatExtKey = 2
    SELTPresFormatExtText = 3
    SELTPresViewInternal = 4
End Enum

''' <summary>
''' Result of loading from a value source. OKNotAllLoaded and DeactivateValueSource both tell
''' the caller to let the default value source load the rest.
''' </summary>
Public Enum SELTProcessResult
    OK = 0
    OKNotAllLoaded = 1
    DeactivateValueSource = 1
End Enum

''' <summary>
''' Which values the value help reads.
''' </summary>
Public Enum SELTReadMode
    [Default] = 0
    Master = 1
    MasterWithResults = 2
    ReadDispatched = 3
    BookmarkState = 4
End Enum

''' <summary>
''' The kind of selector a context asks for. ListOfValues, Value and SELTOneField all name a
''' list from which one value is picked. TreeView and MemberDisplay name the dialog that shows
''' the chosen members in its selection tree: SelUIDialog sets TreeView for pre-selections and
''' the dialog controller opens MemberDisplay expanded. A new context has neither (0).
''' </summary>
Public Enum SELTSelectorType
    TreeView = 2
    ListOfValues = 1
    Value = 1
    SELTOneField = 1
    MemberDisplay = 2
End Enum

''' <summary>
''' Include or exclude.
''' </summary>
Public Enum SELTSignType
    Positive = 0
    Including = 0
    I = 0
    SELTIncluding = 0
    SELTSignTypeI = 0
    SELTSignTypeInclude = 0
    SELCSignTypeInclude = 0
    Negative = 1
    Excluding = 1
End Enum

''' <summary>
''' The tool the dialog opens with. Standard is the default.
''' </summary>
Public Enum SELTStartMode
    [Default] = 0
    Standard = 0
    History = 1
    Favorites = 2
    Selection = 3
End Enum

''' <summary>
''' What a value source does for a service. Every caller knows three answers: the source cannot
''' do it (give up), the source does it itself, or the default value source does it (Default,
''' stsFalse and every value the caller does not name).
''' </summary>
Public Enum SELTSupport
    [Default] = 0
    stsFalse = 0
    No = 1
    NotSupported = 1
    SELTDoesNotSupport = 1
    SELTSupportNo = 1
    SELTSupportNot = 1
    Invalid = 1
    None = 1
    Yes = 2
    Only = 2
    Supported = 2
    SELTUseThirdParSup = 2
    SELTSupportYes = 2
    SELTSupportRead = 2
    Valid = 2
    stsTrue = 2
End Enum

''' <summary>
''' Which text of a value is shown or searched. Standard (also SELTText) is the default text.
''' </summary>
Public Enum SELTTextType
    Standard = 0
    SELTText = 0
    ShortText = 1
    MediumText = 2
    LongText = 3
    SELTNoText = 4
    SELTExtKey = 5
    SELTExtText = 6
End Enum

''' <summary>
''' What a variable stands for. FlatHierarchies (also Single) is the type of the variables of
''' plain values: the variables tool lists and creates them under it, the variable-hierarchy
''' dialog asks its version and date boxes for them. As an info object's VariableType,
''' CharacteristicValues asks the variables tool for both those and, where hierarchies are
''' allowed, hierarchy node variables (SelUIToolVariablesController.CreateVariableTypes), so it
''' has a value of its own. Automatic, Input and Processing name how a variable is filled.
''' </summary>
Public Enum SELTVariableType
    SELTVariableTypeFlatHierarchies = 0
    SELTVariableTypeSingle = 0
    SELTVariableTypeHierarchyNode = 1
    SELTVariableTypeHierarchies = 2
    SELTVariableTypeHierarchy = 2
    SELTVariableTypeTexts = 3
    SELTVariableTypeFormulas = 4
    Automatic = 5
    Input = 6
    Processing = 7
    SELTVariableTypeCharacteristicValues = 8
End Enum
