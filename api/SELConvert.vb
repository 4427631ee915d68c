Option Strict On
Option Explicit On

Imports System.Globalization

''' <summary>
''' Conversions between the selector's values: values, hierarchy nodes, variables, personal
''' values and typed text to selected values; operator and sign codes; dates; screen texts.
''' </summary>
Public Class SELConvert

#Region "Constants"
    Private Const cSIGN_INCLUDE As String = "I"
    Private Const cSIGN_EXCLUDE As String = "E"
    ''' <summary>The internal date form of the backend.</summary>
    Private Const cABAP_DATE As String = "yyyyMMdd"
    Private Const cISO_DATE As String = "yyyy-MM-dd"
    Private Const cKEY_SEPARATOR As String = "|"
    ''' <summary>Marks in typed text: exclude, range, grouping and pattern.</summary>
    Private Const cEXCLUDE_MARK As Char = "!"c
    Private Const cRANGE_MARK As Char = "-"c
    Private Const cOPEN_GROUP As Char = "{"c
    Private Const cCLOSE_GROUP As Char = "}"c
    Private Const cPATTERN_MARK As Char = "*"c
#End Region

    ''' <summary>
    ''' Execution mode of the context whose values are converted next; callers set it before
    ''' ToPersonalValue. Outside VB mode a compound characteristic shows its values without
    ''' the compounding parents, so the personal value keeps that form.
    ''' </summary>
    Public Shared executionMode As SELTExecutionMode

#Region "Operator and sign"
    ''' <summary>The operator of a code such as "EQ" or "BT"; no code means EQ.</summary>
    Public Shared Function ToOperatorType(ByVal iAbapOperator As String) As SELTOperatorType
        If iAbapOperator Is Nothing OrElse iAbapOperator.Trim() = "" Then
            Return SELTOperatorType.EQ
        End If
        Dim lCode As SELTOperatorString = CType([Enum].Parse(GetType(SELTOperatorString), iAbapOperator.Trim().ToUpperInvariant()), SELTOperatorString)
        Return CType(lCode, SELTOperatorType)
    End Function

    ''' <summary>"E" excludes; any other sign, none included, includes.</summary>
    Public Shared Function ToSignType(ByVal iAbapSign As String) As SELTSignType
        If iAbapSign IsNot Nothing AndAlso iAbapSign.Trim().ToUpperInvariant() = cSIGN_EXCLUDE Then
            Return SELTSignType.Negative
        End If
        Return SELTSignType.Positive
    End Function

    Public Shared Function ToAbap(ByVal iSign As SELTSignType) As String
        If iSign = SELTSignType.Negative Then
            Return cSIGN_EXCLUDE
        End If
        Return cSIGN_INCLUDE
    End Function

    ''' <summary>The code of an operator, e.g. "BT" for BT, Between or SELCOperatorTypeBetween.</summary>
    Public Shared Function ToAbap(ByVal iOperator As SELTOperatorType) As String
        If Not [Enum].IsDefined(GetType(SELTOperatorString), CInt(iOperator)) Then
            Throw New ArgumentException("The operator " & CInt(iOperator).ToString() & " has no code.", "iOperator")
        End If
        Return [Enum].GetName(GetType(SELTOperatorString), CInt(iOperator))
    End Function
#End Region

#Region "Dates"
    ''' <summary>The internal form (yyyyMMdd) of a date.</summary>
    Public Shared Function ToAbap(ByVal iDate As Date) As String
        Return iDate.ToString(cABAP_DATE, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The date of its internal form (yyyyMMdd).</summary>
    Public Shared Function ToDate(ByVal iAbapDate As String) As Date
        Return Date.ParseExact(iAbapDate, cABAP_DATE, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A date given as yyyyMMdd or yyyy-MM-dd, written in iFormat. No date gives "".
    ''' Example: "20240131" and "yyyy-MM-dd" give "2024-01-31".
    ''' </summary>
    Public Shared Function ToDateFormat(ByVal iDate As String, ByVal iFormat As String) As String
        If iDate Is Nothing OrElse iDate.Trim() = "" Then
            Return ""
        End If
        Dim lDate As Date = Date.ParseExact(iDate.Trim(), New String() {cABAP_DATE, cISO_DATE}, CultureInfo.InvariantCulture, DateTimeStyles.None)
        Return lDate.ToString(iFormat, CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "Formats and read modes"
    ''' <summary>The search format for a text type: key for no text, otherwise an external format.</summary>
    Public Shared Function ToPresentationFormat(ByVal iTextType As SELTTextType) As SELTPresFormat
        Select Case iTextType
            Case SELTTextType.SELTNoText
                Return SELTPresFormat.SELTPresFormatKey
            Case SELTTextType.SELTExtKey
                Return SELTPresFormat.SELTPresFormatExtKey
            Case SELTTextType.SELTExtText
                Return SELTPresFormat.SELTPresFormatExtText
            Case Else
                Return SELTPresFormat.SELTPresFormatExt
        End Select
    End Function

    Public Shared Function ToScreenPresentationFormat(ByVal iFormat As SELTPresFormat) As String
        Select Case iFormat
            Case SELTPresFormat.SELTPresFormatKey
                Return SELTexts.Key
            Case SELTPresFormat.SELTPresFormatExtKey
                Return "External Key"
            Case SELTPresFormat.SELTPresFormatExtText
                Return SELTexts.Text
            Case SELTPresFormat.SELTPresViewInternal
                Return "Internal Format"
            Case Else
                Return "External Format"
        End Select
    End Function

    Public Shared Function ToScreenPresentationText(ByVal iPresentation As SELTPresentation) As String
        Select Case iPresentation
            Case SELTPresentation.Key
                Return SELTexts.KeyDisplay
            Case SELTPresentation.Text
                Return SELTexts.TextDisplay
            Case SELTPresentation.KeyText
                Return SELTexts.KeyTextDisplay
            Case SELTPresentation.TextKey
                Return SELTexts.TextKeyDisplay
            Case Else
                Return SELTexts.Default
        End Select
    End Function

    Public Shared Function ToScreenTextTypeText(ByVal iTextType As SELTTextType) As String
        Select Case iTextType
            Case SELTTextType.ShortText
                Return "Short Text"
            Case SELTTextType.MediumText
                Return "Medium Text"
            Case SELTTextType.LongText
                Return "Long Text"
            Case SELTTextType.SELTNoText
                Return "No Text"
            Case Else
                Return "Standard Text"
        End Select
    End Function

    Public Shared Function ToScreenAllowedReadMode(ByVal iReadMode As SELTReadMode) As String
        Select Case iReadMode
            Case SELTReadMode.Master
                Return "Values in Master Data"
            Case SELTReadMode.MasterWithResults
                Return "Only Posted Values"
            Case SELTReadMode.ReadDispatched
                Return "Values of the InfoProvider"
            Case SELTReadMode.BookmarkState
                Return "Values of the Saved State"
            Case Else
                Return SELTexts.Default
        End Select
    End Function

    ''' <summary>True when iReadMode is one of iAllowed, or when no allowed modes are named.</summary>
    Public Shared Function IsReadModeAllowed(ByVal iAllowed As SELTReadMode(), ByVal iReadMode As SELTReadMode) As Boolean
        If iAllowed Is Nothing OrElse iAllowed.Length = 0 Then
            Return True
        End If
        Return Array.IndexOf(iAllowed, iReadMode) >= 0
    End Function

    ''' <summary>
    ''' Applies the user's read mode to the info object, under the rules of the settings dialog:
    ''' Default keeps the object's own mode; the saved state is always possible; other modes
    ''' must be allowed, and Master also needs live data (not offline) without value help
    ''' parameters.
    ''' </summary>
    Public Shared Sub SetUserReadMode(ByVal iInfoObject As ISelInfoObject, ByVal iUserReadMode As SELTReadMode, ByVal iMode As SELTExecutionMode)
        If iUserReadMode = SELTReadMode.Default Then
            Return
        End If
        If iUserReadMode = SELTReadMode.Master AndAlso (iMode = SELTExecutionMode.OfflineData OrElse iInfoObject.VHParameters IsNot Nothing) Then
            Return
        End If
        If iUserReadMode = SELTReadMode.BookmarkState OrElse IsReadModeAllowed(iInfoObject.AllowedReadModes, iUserReadMode) Then
            iInfoObject.ReadMode = iUserReadMode
        End If
    End Sub
#End Region

#Region "Numbers"
    ''' <summary>True for data types whose values compare as numbers.</summary>
    Public Shared Function isDataTypeNumeric(ByVal iDataType As String) As Boolean
        If iDataType Is Nothing Then
            Return False
        End If
        Select Case iDataType.Trim().ToUpperInvariant()
            Case "NUMC", "INT1", "INT2", "INT4", "INT8", "DEC", "CURR", "QUAN", "FLTP"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>True when iValue is a whole number (an optional sign, then digits).</summary>
    Public Shared Function ISStringConvertableToInteger(ByVal iValue As String) As Boolean
        Dim lNumber As Long
        Return iValue IsNot Nothing AndAlso Long.TryParse(iValue.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, lNumber)
    End Function
#End Region

#Region "Selected values"
    ''' <summary>
    ''' The key of a selected value: equal selections have equal keys. Made of sign, operator,
    ''' low and high value (internal where known) and hierarchy. A personal value made from the
    ''' selection has the same key.
    ''' </summary>
    Public Shared Function ToSelectedValueKey(ByVal iValue As ISelFullSelectedValue) As String
        Return String.Join(cKEY_SEPARATOR, ToAbap(ToSignType(iValue.ValueSign)), ToAbap(ToOperatorType(iValue.ValueOperator)), _
                           CInt(iValue.LowFlag).ToString(), KeyOf(iValue.ValueLowInt, iValue.ValueLowExt), _
                           CInt(iValue.HighFlag).ToString(), KeyOf(iValue.ValueHighInt, iValue.ValueHighExt), _
                           iValue.HierName, iValue.HierVersion, iValue.HierDateTo)
    End Function

    ''' <summary>A value from the value help, in the given hierarchy or none (Nothing).</summary>
    Public Shared Function ToSelectedValue(ByVal iValue As ISelSelectionValue, ByVal iHierarchy As ISelHierarchy, ByVal iInfoObject As ISelInfoObject) As ISelFullSelectedValue
        Dim lValue As SelSelectedValue = FromSelectionValue(iValue, iInfoObject)
        If iHierarchy IsNot Nothing Then
            SetHierarchy(lValue, iHierarchy)
            SetNode(lValue, Not iValue.IsLeafNode, iInfoObject)
        End If
        Return lValue
    End Function

    ''' <summary>A value from the value help, in the hierarchy that iHierValue selects (a variable hierarchy).</summary>
    Public Shared Function ToSelectedValue(ByVal iValue As ISelSelectionValue, ByVal iHierValue As ISelFullSelectedValue, ByVal iInfoObject As ISelInfoObject) As ISelFullSelectedValue
        Dim lValue As SelSelectedValue = FromSelectionValue(iValue, iInfoObject)
        If iHierValue IsNot Nothing Then
            CopyHierarchy(lValue, iHierValue)
            SetNode(lValue, Not iValue.IsLeafNode, iInfoObject)
        End If
        Return lValue
    End Function

    ''' <summary>A value from the value help, equal or compared with iOperator, without hierarchy.</summary>
    Public Shared Function ToSelectedValue(ByVal iValue As ISelSelectionValue, ByVal iInfoObjectName As String, ByVal iOperator As SELTOperatorType, ByVal iSign As SELTSignType) As ISelFullSelectedValue
        Dim lValue As SelSelectedValue = FromSelectionValue(iValue, Nothing)
        lValue.InfoObjectName = iInfoObjectName
        lValue.ValueOperator = ToAbap(iOperator)
        lValue.ValueSign = ToAbap(iSign)
        Return lValue
    End Function

    ''' <summary>A hierarchy node of iHierarchy; the node's NodeKey becomes the value's Tag.</summary>
    Public Shared Function ToSelectedValue(ByVal iNode As ISelHierNodeValue, ByVal iHierarchy As ISelHierarchy, ByVal iInfoObject As ISelInfoObject) As ISelFullSelectedValue
        Dim lValue As SelSelectedValue = FromNode(iNode, iInfoObject)
        If iHierarchy IsNot Nothing Then
            SetHierarchy(lValue, iHierarchy)
        End If
        Return lValue
    End Function

    ''' <summary>A hierarchy node of the hierarchy that iHierValue selects (a variable hierarchy).</summary>
    Public Shared Function ToSelectedValue(ByVal iNode As ISelHierNodeValue, ByVal iHierValue As ISelFullSelectedValue, ByVal iInfoObject As ISelInfoObject) As ISelFullSelectedValue
        Dim lValue As SelSelectedValue = FromNode(iNode, iInfoObject)
        If iHierValue IsNot Nothing Then
            CopyHierarchy(lValue, iHierValue)
        End If
        Return lValue
    End Function

    ''' <summary>A variable, in the hierarchy iHierValue selects, if any.</summary>
    Public Shared Function ToSelectedValue(ByVal iVariable As ISelVariable, ByVal iHierValue As ISelFullSelectedValue, ByVal iInfoObject As ISelInfoObject, ByVal iOperator As SELTOperatorType, ByVal iSign As SELTSignType) As ISelFullSelectedValue
        Dim lValue As New SelSelectedValue
        lValue.InfoObjectName = iInfoObject.TechName
        lValue.LowFlag = SELTLowHighFlag.Variable
        SetLow(lValue, iVariable.TechName, iVariable.TechName, iVariable.TechName, iVariable.DisplayText)
        lValue.ValueOperator = ToAbap(iOperator)
        lValue.ValueSign = ToAbap(iSign)
        If iHierValue IsNot Nothing Then
            CopyHierarchy(lValue, iHierValue)
        End If
        Return lValue
    End Function

    ''' <summary>
    ''' A range from two single values: the low fields of iLow and of iHigh become low and high
    ''' of the result; without iHigh the result has no high value.
    ''' </summary>
    Public Shared Function ToSelectedValue(ByVal iLow As ISelFullSelectedValue, ByVal iHigh As ISelFullSelectedValue, ByVal iOperator As SELTOperatorType, ByVal iSign As SELTSignType) As ISelFullSelectedValue
        Dim lValue As New SelSelectedValue
        lValue.InfoObjectName = iLow.InfoObjectName
        lValue.IsNonConcatenatedMode = iLow.IsNonConcatenatedMode
        lValue.HierName = iLow.HierName
        lValue.LowFlag = iLow.LowFlag
        lValue.ValueLowInt = iLow.ValueLowInt
        lValue.ValueLowIntNC = iLow.ValueLowIntNC
        lValue.ValueLowExt = iLow.ValueLowExt
        lValue.ValueLowExtNC = iLow.ValueLowExtNC
        lValue.ValueLowText = iLow.ValueLowText
        lValue.ShiftLow = iLow.ShiftLow
        If iHigh IsNot Nothing Then
            lValue.HighFlag = iHigh.LowFlag
            lValue.ValueHighInt = iHigh.ValueLowInt
            lValue.ValueHighIntNC = iHigh.ValueLowIntNC
            lValue.ValueHighExt = iHigh.ValueLowExt
            lValue.ValueHighExtNC = iHigh.ValueLowExtNC
            lValue.ValueHighText = iHigh.ValueLowText
            lValue.ShiftHigh = iHigh.ShiftLow
        End If
        lValue.ValueOperator = ToAbap(iOperator)
        lValue.ValueSign = ToAbap(iSign)
        Return lValue
    End Function

    ''' <summary>
    ''' The selection a personal value stands for, for iInfoObject. An entry of a hierarchy's
    ''' history without hierarchy of its own is placed in iHierarchy. Nothing for a value set,
    ''' which stands for several selections.
    ''' </summary>
    ''' <param name="iIsCompound">The characteristic is compounded.</param>
    ''' <param name="iUseConcatenated">Its values are shown with their compounding parents.</param>
    Public Shared Function ToSelectedValue(ByVal iValue As ISelPersonalValue, ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iIsCompound As Boolean, ByVal iUseConcatenated As Boolean) As ISelFullSelectedValue
        Dim lPersonalValue As SelPersonalValue = TryCast(iValue, SelPersonalValue)
        If iValue.LowFlag = SELTPersValFlag.ValueSet OrElse lPersonalValue Is Nothing OrElse lPersonalValue.SelectedValue Is Nothing Then
            Return Nothing
        End If

        Dim lValue As SelSelectedValue = CType(lPersonalValue.SelectedValue.Clone(), SelSelectedValue)
        lValue.InfoObjectName = iInfoObject.TechName
        lValue.IsNonConcatenatedMode = iIsCompound AndAlso Not iUseConcatenated
        If iHierarchy IsNot Nothing AndAlso iValue.LowFlag = SELTPersValFlag.Hierarchy AndAlso lValue.HierNameFlag = SELTLowHighFlag.Nothing Then
            SetHierarchy(lValue, iHierarchy)
        End If
        Return lValue
    End Function

    ''' <summary>
    ''' The personal value (history entry) of a selection. Its key is the selection's key, its
    ''' name and text are those shown for the selection. Nothing for no selection.
    ''' </summary>
    Public Shared Function ToPersonalValue(ByVal iValue As ISelFullSelectedValue, ByVal iIsCompound As Boolean) As ISelPersonalValue
        If iValue Is Nothing Then
            Return Nothing
        End If

        Dim lPersonalValue As New SelPersonalValue(ToSelectedValueKey(iValue))
        Dim lOperator As SELTOperatorType = ToOperatorType(iValue.ValueOperator)
        Dim lIsRange As Boolean = (lOperator = SELTOperatorType.BT OrElse lOperator = SELTOperatorType.NB)

        lPersonalValue.SelectedValue = CType(iValue.Clone(), ISelFullSelectedValue)
        lPersonalValue.Operator = lOperator
        lPersonalValue.Sign = ToSignType(iValue.ValueSign)
        lPersonalValue.NodeIObjName = iValue.NodeIObjName
        lPersonalValue.LowFlag = ToPersValFlag(iValue.LowFlag, iValue.HierNameFlag)
        lPersonalValue.HighFlag = ToPersValFlag(iValue.HighFlag, SELTLowHighFlag.Nothing)

        lPersonalValue.TechName = iValue.ValueLowExt
        lPersonalValue.DisplayText = TextOrQuotedKey(iValue.ValueLowText, iValue.ValueLowExt)
        If lIsRange Then
            lPersonalValue.TechName = lPersonalValue.TechName & " - " & iValue.ValueHighExt
            lPersonalValue.DisplayText = lPersonalValue.DisplayText & " - " & TextOrQuotedKey(iValue.ValueHighText, iValue.ValueHighExt)
        End If
        If iIsCompound AndAlso executionMode <> SELTExecutionMode.VB AndAlso iValue.ValueLowExtNC IsNot Nothing Then
            lPersonalValue.LowExternalValueNC = iValue.ValueLowExtNC
        Else
            lPersonalValue.LowExternalValueNC = iValue.ValueLowExt
        End If
        Return lPersonalValue
    End Function
#End Region

#Region "Typed text"
    ''' <summary>
    ''' The selections typed in iText, one per part between separators (empty parts skipped).
    ''' A part is read as the selector shows values as keys: "!" excludes; a leading "&gt;=",
    ''' "&lt;=", "&gt;" or "&lt;" is the operator; "low-high" is a range; "{...}" keeps a hyphen
    ''' inside a value; "*" makes a pattern. A part that cannot be read (an empty bound, an
    ''' unclosed brace, more than one hyphen) comes back unparsed: LowFlag SELCLowHighUnknown with
    ''' the part as its key.
    ''' Example: "A;!{B-1};>=10;1-5" gives A, B-1 excluded, GE 10 and BT 1..5.
    ''' </summary>
    ''' <param name="iNoRanges">Ranges are not allowed: a hyphen belongs to the value.</param>
    ''' <param name="iSingleValue">Only one selection is allowed: only the first part is read.</param>
    Public Shared Function ToSelectedValues(ByVal iText As String, ByVal iInfoObject As ISelInfoObject, ByVal iSeparator As String, ByVal iNoRanges As Boolean, ByVal iSingleValue As Boolean) As ISelFullSelectedValues
        Dim lValues As New SelSelectedValues("")
        If iText Is Nothing Then
            Return lValues
        End If

        For Each lPart As String In iText.Split(New String() {iSeparator}, StringSplitOptions.None)
            lPart = lPart.Trim()
            If lPart <> "" Then
                Dim lValue As SelSelectedValue = ParseEntry(lPart, iNoRanges)
                lValue.InfoObjectName = iInfoObject.TechName
                lValue.IsNonConcatenatedMode = iInfoObject.IsCompoundCharacteristic AndAlso Not iInfoObject.UseConcatenatedValue
                lValues.Add(lValue)
                If iSingleValue Then
                    Exit For
                End If
            End If
        Next
        Return lValues
    End Function

    ''' <summary>One typed selection (see ToSelectedValues).</summary>
    Private Shared Function ParseEntry(ByVal iEntry As String, ByVal iNoRanges As Boolean) As SelSelectedValue
        Dim lValue As New SelSelectedValue
        Dim lRest As String = iEntry
        Dim lOperator As SELTOperatorType = SELTOperatorType.EQ

        If lRest.StartsWith(cEXCLUDE_MARK) Then
            lValue.ValueSign = cSIGN_EXCLUDE
            lRest = lRest.Substring(1).TrimStart()
        End If
        For Each lPrefix As String In New String() {">=", "<=", ">", "<"}
            If lRest.StartsWith(lPrefix) Then
                lOperator = ToOperatorType(PrefixOperator(lPrefix))
                lRest = lRest.Substring(lPrefix.Length).TrimStart()
                Exit For
            End If
        Next

        Dim lBounds As List(Of String) = SplitBounds(lRest, iNoRanges OrElse lOperator <> SELTOperatorType.EQ)
        If lBounds Is Nothing OrElse lBounds.Count > 2 Then
            Return Unparsed(iEntry)
        End If
        For lIndex As Integer = 0 To lBounds.Count - 1
            lBounds(lIndex) = Ungroup(lBounds(lIndex))
            If lBounds(lIndex) Is Nothing Then
                Return Unparsed(iEntry)
            End If
        Next

        lValue.LowFlag = SELTLowHighFlag.Value
        SetLow(lValue, lBounds(0), lBounds(0), lBounds(0), lBounds(0))
        If lBounds.Count = 2 Then
            lOperator = SELTOperatorType.BT
            lValue.HighFlag = SELTLowHighFlag.Value
            lValue.ValueHighInt = lBounds(1)
            lValue.ValueHighIntNC = lBounds(1)
            lValue.ValueHighExt = lBounds(1)
            lValue.ValueHighExtNC = lBounds(1)
            lValue.ValueHighText = lBounds(1)
        ElseIf lOperator = SELTOperatorType.EQ AndAlso lBounds(0).IndexOf(cPATTERN_MARK) >= 0 Then
            lOperator = SELTOperatorType.CP
        End If
        lValue.ValueOperator = ToAbap(lOperator)
        Return lValue
    End Function

    ''' <summary>
    ''' The parts of iText between hyphens outside braces (a hyphen at the start belongs to the
    ''' value). Nothing when braces do not pair.
    ''' </summary>
    Private Shared Function SplitBounds(ByVal iText As String, ByVal iSingle As Boolean) As List(Of String)
        Dim lBounds As New List(Of String)
        Dim lDepth As Integer = 0
        Dim lStart As Integer = 0
        For lIndex As Integer = 0 To iText.Length - 1
            Select Case iText(lIndex)
                Case cOPEN_GROUP
                    lDepth += 1
                Case cCLOSE_GROUP
                    lDepth -= 1
                    If lDepth < 0 Then
                        Return Nothing
                    End If
                Case cRANGE_MARK
                    If lDepth = 0 AndAlso lIndex > 0 AndAlso Not iSingle Then
                        lBounds.Add(iText.Substring(lStart, lIndex - lStart).Trim())
                        lStart = lIndex + 1
                    End If
            End Select
        Next
        lBounds.Add(iText.Substring(lStart).Trim())
        If lDepth <> 0 Then
            Return Nothing
        End If
        Return lBounds
    End Function

    ''' <summary>A bound without its enclosing braces; Nothing when braces remain inside.</summary>
    Private Shared Function Ungroup(ByVal iBound As String) As String
        Dim lBound As String = iBound
        If lBound.Length >= 2 AndAlso lBound(0) = cOPEN_GROUP AndAlso lBound(lBound.Length - 1) = cCLOSE_GROUP Then
            lBound = lBound.Substring(1, lBound.Length - 2).Trim()
        End If
        If lBound = "" OrElse lBound.IndexOf(cOPEN_GROUP) >= 0 OrElse lBound.IndexOf(cCLOSE_GROUP) >= 0 Then
            Return Nothing
        End If
        Return lBound
    End Function

    Private Shared Function PrefixOperator(ByVal iPrefix As String) As String
        Select Case iPrefix
            Case ">="
                Return "GE"
            Case "<="
                Return "LE"
            Case ">"
                Return "GT"
            Case Else
                Return "LT"
        End Select
    End Function

    ''' <summary>An entry that could not be read, kept as typed.</summary>
    Private Shared Function Unparsed(ByVal iEntry As String) As SelSelectedValue
        Dim lValue As New SelSelectedValue
        lValue.LowFlag = SELTLowHighFlag.SELCLowHighUnknown
        SetLow(lValue, iEntry, iEntry, iEntry, Nothing)
        Return lValue
    End Function
#End Region

#Region "Helpers"
    Private Shared Function FromSelectionValue(ByVal iValue As ISelSelectionValue, ByVal iInfoObject As ISelInfoObject) As SelSelectedValue
        Dim lValue As New SelSelectedValue
        lValue.LowFlag = SELTLowHighFlag.Value
        SetLow(lValue, iValue.InternalValue, iValue.TechName, iValue.ExternalValueNC, iValue.DisplayText)
        If iInfoObject IsNot Nothing Then
            lValue.InfoObjectName = iInfoObject.TechName
            lValue.IsNonConcatenatedMode = iInfoObject.IsCompoundCharacteristic AndAlso Not iInfoObject.UseConcatenatedValue
        End If
        Return lValue
    End Function

    Private Shared Function FromNode(ByVal iNode As ISelHierNodeValue, ByVal iInfoObject As ISelInfoObject) As SelSelectedValue
        Dim lValue As New SelSelectedValue
        Dim lTexts As ISelTexts = TryCast(iNode, ISelTexts)
        lValue.InfoObjectName = iInfoObject.TechName
        lValue.LowFlag = SELTLowHighFlag.Value
        If lTexts IsNot Nothing Then
            SetLow(lValue, iNode.TechName, iNode.TechName, iNode.TechName, lTexts.DisplayText)
        Else
            SetLow(lValue, iNode.TechName, iNode.TechName, iNode.TechName, Nothing)
        End If
        lValue.Tag = iNode.NodeKey
        SetNode(lValue, iNode.HasChildren, iInfoObject)
        Return lValue
    End Function

    Private Shared Sub SetLow(ByVal cValue As SelSelectedValue, ByVal iInt As String, ByVal iExt As String, ByVal iExtNC As String, ByVal iText As String)
        cValue.ValueLowInt = iInt
        cValue.ValueLowIntNC = iInt
        cValue.ValueLowExt = iExt
        cValue.ValueLowExtNC = iExtNC
        cValue.ValueLowText = iText
    End Sub

    ''' <summary>A node with nodes below it selects its subtree: its info object is named.</summary>
    Private Shared Sub SetNode(ByVal cValue As SelSelectedValue, ByVal iHasChildren As Boolean, ByVal iInfoObject As ISelInfoObject)
        If iHasChildren Then
            cValue.NodeIObjName = iInfoObject.TechName
        End If
    End Sub

    ''' <summary>Places the value in the fixed hierarchy iHierarchy (name, version, date).</summary>
    Private Shared Sub SetHierarchy(ByVal cValue As SelSelectedValue, ByVal iHierarchy As ISelHierarchy)
        cValue.HierNameFlag = SELTLowHighFlag.Value
        cValue.HierName = iHierarchy.TechName
        cValue.HierNameExt = iHierarchy.TechName
        cValue.HierText = iHierarchy.DisplayText
        If iHierarchy.Version IsNot Nothing AndAlso iHierarchy.Version <> "" Then
            cValue.HierVersionFlag = SELTLowHighFlag.Value
            cValue.HierVersion = iHierarchy.Version
            cValue.HierVersionExt = iHierarchy.Version
            cValue.HierVersionText = iHierarchy.Version
        End If
        If iHierarchy.DateTo IsNot Nothing AndAlso iHierarchy.DateTo <> "" Then
            cValue.HierDateToFlag = SELTLowHighFlag.Value
            cValue.HierDateTo = iHierarchy.DateTo
            cValue.HierDateToExt = iHierarchy.DateToExt
            cValue.HierDateToText = iHierarchy.DateToExt
        ElseIf iHierarchy.TempHierValue IsNot Nothing AndAlso iHierarchy.TempHierValue <> "" Then
            cValue.TempHierFlag = SELTLowHighFlag.Value
            cValue.TempHierValue = iHierarchy.TempHierValue
        End If
    End Sub

    ''' <summary>Takes the hierarchy fields of iHierValue (which may name variables).</summary>
    Private Shared Sub CopyHierarchy(ByVal cValue As SelSelectedValue, ByVal iHierValue As ISelFullSelectedValue)
        cValue.HierNameFlag = iHierValue.HierNameFlag
        cValue.HierName = iHierValue.HierName
        cValue.HierNameExt = iHierValue.HierNameExt
        cValue.HierText = iHierValue.HierText
        cValue.HierVersionFlag = iHierValue.HierVersionFlag
        cValue.HierVersion = iHierValue.HierVersion
        cValue.HierVersionExt = iHierValue.HierVersionExt
        cValue.HierVersionText = iHierValue.HierVersionText
        cValue.HierDateToFlag = iHierValue.HierDateToFlag
        cValue.HierDateTo = iHierValue.HierDateTo
        cValue.HierDateToExt = iHierValue.HierDateToExt
        cValue.HierDateToText = iHierValue.HierDateToText
        cValue.TempHierFlag = iHierValue.TempHierFlag
        cValue.TempHierValue = iHierValue.TempHierValue
    End Sub

    ''' <summary>The kind of personal value for a low or high flag (a value in a hierarchy is a hierarchy entry).</summary>
    Private Shared Function ToPersValFlag(ByVal iFlag As SELTLowHighFlag, ByVal iHierNameFlag As SELTLowHighFlag) As SELTPersValFlag
        Select Case iFlag
            Case SELTLowHighFlag.Variable
                Return SELTPersValFlag.Variable
            Case SELTLowHighFlag.Compound
                Return SELTPersValFlag.Compound
            Case Else
                If iHierNameFlag = SELTLowHighFlag.Nothing Then
                    Return SELTPersValFlag.Value
                End If
                Return SELTPersValFlag.Hierarchy
        End Select
    End Function

    Private Shared Function KeyOf(ByVal iInternal As String, ByVal iExternal As String) As String
        If iInternal Is Nothing OrElse iInternal = "" Then
            Return iExternal
        End If
        Return iInternal
    End Function

    ''' <summary>The text, or the key in quotes when there is none.</summary>
    Private Shared Function TextOrQuotedKey(ByVal iText As String, ByVal iKey As String) As String
        If iText Is Nothing OrElse iText.Trim() = "" Then
            Return "'" & iKey & "'"
        End If
        Return iText
    End Function
#End Region

End Class
