Option Strict On
Option Explicit On

''' <summary>
''' The sign of a selected value ("I" include, "E" exclude).
''' </summary>
Public Interface ISelSelectedValue
    Property ValueSign() As String
End Interface

''' <summary>
''' One chosen selection: a value, range, variable or hierarchy node with its texts. Low and
''' high fields come in four forms: internal and external, each also non-concatenated (NC) for
''' compound characteristics.
''' </summary>
Public Interface ISelFullSelectedValue
    Inherits ISelSelectedValue, ICloneable

    Property InfoObjectName() As String
    Property ValueOperator() As String
    Property LowFlag() As SELTLowHighFlag
    ReadOnly Property HighFlag() As SELTLowHighFlag
    Property ValueLowInt() As String
    Property ValueLowIntNC() As String
    Property ValueLowExt() As String
    Property ValueLowExtNC() As String
    Property ValueLowText() As String
    ReadOnly Property ValueHighInt() As String
    ReadOnly Property ValueHighIntNC() As String
    ReadOnly Property ValueHighExt() As String
    ReadOnly Property ValueHighExtNC() As String
    ReadOnly Property ValueHighText() As String
    Property ShiftLow() As String
    Property ShiftHigh() As String
    Property IsNonConcatenatedMode() As Boolean
    ReadOnly Property NodeIObjName() As String
    ReadOnly Property Tag() As Object
    Property HierNameFlag() As SELTLowHighFlag
    Property HierName() As String
    Property HierNameExt() As String
    Property HierText() As String
    Property HierVersionFlag() As SELTLowHighFlag
    Property HierVersion() As String
    Property HierVersionExt() As String
    Property HierVersionText() As String
    Property HierDateToFlag() As SELTLowHighFlag
    Property HierDateTo() As String
    Property HierDateToExt() As String
    Property HierDateToText() As String
    Property TempHierFlag() As SELTLowHighFlag
    Property TempHierValue() As String
End Interface

''' <summary>
''' The chosen selections, in order.
''' </summary>
Public Interface ISelFullSelectedValues
    Inherits IEnumerable
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue
    Sub Add(ByVal iValue As ISelFullSelectedValue)
    Sub Clear()
    ''' <summary>True when a value with this key (SELConvert.ToSelectedValueKey) is held.</summary>
    Function Contains(ByVal iKey As String) As Boolean
End Interface

''' <summary>
''' A history or favourite entry, or a saved value set.
''' </summary>
Public Interface ISelPersonalValue
    ReadOnly Property Key() As String
    ReadOnly Property TechName() As String
    ReadOnly Property DisplayText() As String
    ReadOnly Property LowFlag() As SELTPersValFlag
    ReadOnly Property HighFlag() As SELTPersValFlag
    ReadOnly Property [Operator]() As SELTOperatorType
    ReadOnly Property Sign() As SELTSignType
    ReadOnly Property NodeIObjName() As String
    ReadOnly Property LowExternalValueNC() As String
    ReadOnly Property ValueSetId() As String
    ReadOnly Property ValueSetText() As String
End Interface

''' <summary>
''' Personal values in order, each reached also by its key.
''' </summary>
Public Interface ISelPersonalValues
    Inherits IEnumerable
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelPersonalValue
    Default ReadOnly Property Item(ByVal iKey As String) As ISelPersonalValue
    Function Contains(ByVal iKey As String) As Boolean
    Sub Add(ByVal iValue As ISelPersonalValue)
    Sub Insert(ByVal iIndex As Integer, ByVal iValue As ISelPersonalValue)
    Sub Remove(ByVal iKey As String)
    Sub Clear()
    ''' <summary>False when the entries must be loaded again.</summary>
    Property ValidValues() As Boolean
End Interface

''' <summary>
''' A value offered by the value help (a member of the characteristic or a hierarchy leaf).
''' </summary>
Public Interface ISelSelectionValue
    Inherits ISelTexts
    ReadOnly Property TechName() As String
    ReadOnly Property InternalValue() As String
    ReadOnly Property ExternalValueNC() As String
    ReadOnly Property IsLeafNode() As Boolean
    ReadOnly Property AttributeKey(ByVal iAttributeTechName As String) As String
    ReadOnly Property AttributeText(ByVal iAttributeTechName As String) As String
End Interface

''' <summary>
''' The values offered by the value help.
''' </summary>
Public Interface ISelSelectionValues
    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelSelectionValue
End Interface

''' <summary>
''' A condition that restricts the values read (a search or a restriction).
''' </summary>
Public Interface ISelSelectionCondition
    ReadOnly Property Key() As String
    Property ObjName() As String
    Property LowValue() As String
    Property [Operator]() As SELTOperatorType
    Property Sign() As SELTSignType
    Property PresentationFormat() As SELTPresFormat
End Interface

''' <summary>
''' Restrictions, each held once (by its key).
''' </summary>
Public Interface ISelSelectionConditions
    Inherits IEnumerable
    Function Contains(ByVal iKey As String) As Boolean
    Sub Add(ByVal iCondition As ISelSelectionCondition)
End Interface

''' <summary>
''' A search condition, in a hierarchy also below a start node and down to a level.
''' </summary>
Public Interface ISelHierSelectionCondition
    Inherits ISelSelectionCondition
    Property HighValue() As String
    Property ParentNodeId() As String
    Property MaxSearchLevel() As Integer
End Interface

''' <summary>
''' The conditions of one search.
''' </summary>
Public Interface ISelHierSelectionConditions
    Inherits IEnumerable
    Sub Add(ByVal iCondition As ISelHierSelectionCondition)
End Interface
