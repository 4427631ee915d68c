Option Explicit On
Option Strict On

Imports com.sap.bi.et.selector.api

Public Class SelUIUtil
    '****************************************************************************
    'Constants
    '****************************************************************************
    Private Const cANA_DFT_SEL_SCR_SV As String = "ANA_DFT_SEL_SCR_SV"
    
    '****************************************************************************
    ' Member fields
    '****************************************************************************
    ' stores the valuesource
    Private Shared psDefaultValueSource As ISelGetMetaData

    ''' <summary>
    ''' chyphen is the ASCII hyphen and chyphenx a distinct typographic dash.
    ''' GetSingleValueDisplayText joins range keys with the first and range texts with the second.
    ''' It wraps a single value in braces when either dash occurs in it, so that the value is not
    ''' read as an interval.
    ''' </summary>
    Private Const chyphen As String = "-"
    Private Const chyphenx As String = "–"
    ''' <summary>
    ''' Collects Key-mode display text across GetDisplayText calls. It is cleared whenever
    ''' GetDisplayText runs in Key mode and is written only while ValidateFlg is False. Because it
    ''' is Public and Shared, there is one value per process, and successive callers overwrite each
    ''' other's text.
    ''' </summary>
    Public Shared ValidateTextString As String = ""
    ''' <summary>
    ''' Reset to False at the start of every GetSingleValueDisplayText call and set to True when a
    ''' non-range value's display result contains either dash. GetDisplayText reads it right after
    ''' such a call to decide whether to record text in ValidateTextString.
    ''' </summary>
    Private Shared ValidateFlg As Boolean = False

    '****************************************************************************
    ' Constants
    '****************************************************************************
    Friend Const VAL_SEPARATOR As String = ";"
    ''' <summary>
    ''' Message class and number sent with both the warning and the error that
    ''' ValidateValuesForFileUpLoad raises.
    ''' </summary>
    Private Const SELECTOR_MESSAGE_CLASS As String = "RSR_EXCEL_RUNTIME"
    Private Const SELECTOR_MESSAGE_NUMBER As String = "129"

    ''' <summary>
    ''' Instances hold no state, because every member is Shared.
    ''' </summary>
    Public Sub New()
    End Sub

    '****************************************************************************
    ' Summary : Decide type of Low Value from the SelPersFlags
    '****************************************************************************
    Private Shared Function GetLowValueSelType(ByVal iSelValue As ISelFullSelectedValue) As SelUISelectionType
        ' Assigning Nothing yields the enum's default (zero) member. The caller receives it when
        ' LowFlag is not Value, or when a non-EQ operator has a HighFlag other than Value or
        ' Variable. The test order matters: a hierarchy name is checked before the operator, so a
        ' value with a hierarchy name counts as a node even when its operator is not EQ.
        GetLowValueSelType = Nothing

        If iSelValue.LowFlag = SELTLowHighFlag.Value Then
            ' A fixed or compound hierarchy name goes to the ISelFullSelectedValue overload of
            ' GetHierPersType, which the argument's static type selects, and that overload decides
            ' between parent node and leaf node.
            If iSelValue.HierNameFlag = SELTLowHighFlag.Value OrElse iSelValue.HierNameFlag = SELTLowHighFlag.Compound Then
                GetLowValueSelType = GetHierPersType(iSelValue)
            ElseIf iSelValue.HierNameFlag = SELTLowHighFlag.Variable Then
                GetLowValueSelType = SelUISelectionType.VariableNode
            ElseIf SELConvert.ToOperatorType(iSelValue.ValueOperator) <> SELTOperatorType.EQ Then
                If iSelValue.HighFlag = SELTLowHighFlag.Value Then
                    GetLowValueSelType = SelUISelectionType.FixValueRange
                ElseIf iSelValue.HighFlag = SELTLowHighFlag.Variable Then
                    GetLowValueSelType = SelUISelectionType.VariableRange
                End If
            Else
                GetLowValueSelType = SelUISelectionType.FixValue
            End If
        End If
    End Function

    Private Shared Function GetLowVariableSelType(iSelValue As ISelFullSelectedValue) As SelUISelectionType
        ' Applies only when the low part is a variable; otherwise the enum default is returned.
        ' The operator is tested before the hierarchy flag. A non-EQ variable is therefore a
        ' VariableRange even when a hierarchy name is set, while an EQ variable with a fixed or
        ' variable hierarchy name becomes a VariableNode.
        GetLowVariableSelType = Nothing
        If (iSelValue.LowFlag = SELTLowHighFlag.Variable) Then
            If SELConvert.ToOperatorType(iSelValue.ValueOperator) <> SELTOperatorType.EQ Then
                GetLowVariableSelType = SelUISelectionType.VariableRange
            ElseIf iSelValue.HierNameFlag = SELTLowHighFlag.Value OrElse iSelValue.HierNameFlag = SELTLowHighFlag.Variable Then
                GetLowVariableSelType = SelUISelectionType.VariableNode
            Else
                GetLowVariableSelType = SelUISelectionType.VariableValue
            End If
        End If

    End Function
    '****************************************************************************
    ' Summary : Decide type of Low Value of a personal value
    '****************************************************************************
    Private Shared Function GetLowValuePersType( _
                ByVal iPersValue As ISelPersonalValue) As SelUISelectionType
        ' Personal values already carry a typed Operator, so no SELConvert call is needed, and
        ' there is no hierarchy test because the caller routes hierarchies to GetHierPersType. A
        ' low flag other than Value, or a range whose high flag is neither Value nor Variable,
        ' returns the enum default.
        GetLowValuePersType = Nothing

        If iPersValue.LowFlag = SELTPersValFlag.Value Then
            If iPersValue.Operator <> SELTOperatorType.EQ Then
                If iPersValue.HighFlag = SELTPersValFlag.Value Then
                    GetLowValuePersType = SelUISelectionType.FixValueRange
                ElseIf iPersValue.HighFlag = SELTPersValFlag.Variable Then
                    GetLowValuePersType = SelUISelectionType.VariableRange
                End If
            Else
                GetLowValuePersType = SelUISelectionType.FixValue
            End If
        End If
    End Function

    '****************************************************************************
    ' Summary : Fills the selectionItem for a hierarchy that is passed as PersonalValue
    ' Note    : Used by Conversion from PersonalValue. Text may not be filled
    '****************************************************************************
    Private Shared Function GetHierPersType( _
                ByVal iPersValue As ISelPersonalValue) As SelUISelectionType
        ' For a personal value stored as a hierarchy, a non-blank node InfoObject name marks a
        ' parent node, and a blank or Nothing name gives a leaf. Any other low flag returns the
        ' enum default.
        GetHierPersType = Nothing

        If iPersValue.LowFlag = SELTPersValFlag.Hierarchy Then

            ' SAP note 1432521
            If iPersValue.NodeIObjName IsNot Nothing AndAlso Trim(iPersValue.NodeIObjName) <> "" Then
                GetHierPersType = SelUISelectionType.FixParentNode
            Else
                GetHierPersType = SelUISelectionType.FixLeafNode
            End If
        End If
    End Function

    '****************************************************************************
    ' Summary : Handles SelSelectedFullValue and SelHierarchyNode
    ' Note    : Used by Conversion from SelValue
    '****************************************************************************
    Private Shared Function GetHierPersType( _
          ByVal iValue As ISelFullSelectedValue) As SelUISelectionType

        ' Covers full values that carry any kind of hierarchy name. A parent node is recognised by
        ' a non-blank node InfoObject name, or by a compound high part with a non-empty high
        ' external value. Everything else counts as a leaf. A HierNameFlag of Nothing returns the
        ' enum default.
        GetHierPersType = Nothing
        If iValue.HierNameFlag <> SELTLowHighFlag.Nothing Then

            ' SAP note 1432521
            If iValue.NodeIObjName IsNot Nothing AndAlso Trim(iValue.NodeIObjName) <> "" Then
                GetHierPersType = SelUISelectionType.FixParentNode
            ElseIf iValue.HighFlag = SELTLowHighFlag.Compound AndAlso iValue.ValueHighExt <> "" Then
                GetHierPersType = SelUISelectionType.FixParentNode
            Else
                GetHierPersType = SelUISelectionType.FixLeafNode

            End If
        End If
    End Function

    '****************************************************************************
    ' Summary : Decide type of Low Variable of a personal value
    '****************************************************************************
    Private Shared Function GetLowVariablePersType( _
                ByVal iPersValue As ISelPersonalValue) As SelUISelectionType
        ' A variable personal value is a range for any operator other than EQ and a single
        ' variable value for EQ. Other low flags return the enum default.
        GetLowVariablePersType = Nothing

        If iPersValue.LowFlag = SELTPersValFlag.Variable Then
            If iPersValue.Operator <> SELTOperatorType.EQ Then
                GetLowVariablePersType = SelUISelectionType.VariableRange
            Else
                GetLowVariablePersType = SelUISelectionType.VariableValue
            End If
        End If
    End Function


    '****************************************************************************
    ' Summary : Returns the default value source
    '*****************************************************************************
    Friend Shared Function DefaultValueSource() As ISelGetMetaData
        ' Created on the first call over an RFC interface and returned unchanged on later calls,
        ' until InitAll sets it back to Nothing.
        If psDefaultValueSource Is Nothing Then
            psDefaultValueSource = New SelGetMetaData(New SelRfcInterface)
        End If

        Return psDefaultValueSource

    End Function

    '****************************************************************************
    ' Summary : Initialisation
    '****************************************************************************
    Friend Shared Sub InitAll()
        ' Resets both shared caches in one call: the next DefaultValueSource call builds a fresh
        ' source, and SELDataCache starts empty.
        psDefaultValueSource = Nothing
        SELDataCache.ClearCache()
    End Sub

#Region "SelectionItem"
    '****************************************************************************
    '   Name    :   ToSelectionItem
    '   Class   :   cSelUIUtil
    '   Note    :   If selValue is Variable, we only check the information in low
    '               We don't care about values in high.
    '****************************************************************************
    Friend Shared Function ToSelectionItem(ByVal iSelValue As ISelFullSelectedValue, ByVal iConcatenated As Boolean, ByVal iCompoundChar As Boolean) As SelUISelectionItem
        Dim lSelItem As SelUISelectionItem
        Dim lIsIncluded As Boolean
        Dim lSelType As SelUISelectionType
        Dim lKey As String
        Dim lText As String
        Dim lLowExt As String
        Dim lHighExt As String
        ' A Nothing value yields Nothing instead of an item. Note the parameter order: the
        ' concatenated flag comes before the compound flag here, which is the reverse of the
        ' personal-value overload.
        If iSelValue Is Nothing Then
            Return Nothing
        End If
        lLowExt = iSelValue.ValueLowExt
        lHighExt = iSelValue.ValueHighExt
        ' For compound characteristics that are not shown concatenated, the non-compounded (NC)
        ' external forms become the key parts. Variables keep their normal external names, because
        ' their key is the variable itself.
        If iSelValue.LowFlag <> SELTLowHighFlag.Variable Then
            If iCompoundChar = True Then
                If Not iConcatenated Then
                    lLowExt = iSelValue.ValueLowExtNC
                    lHighExt = iSelValue.ValueHighExtNC
                End If
            End If
        End If

        ' A LowFlag other than Value or Variable leaves lSelType at the enum default. Such a value
        ' then gets only the plain key and text handling below.
        Select Case iSelValue.LowFlag
            Case SELTLowHighFlag.Value
                lSelType = GetLowValueSelType(iSelValue)

            Case SELTLowHighFlag.Variable
                lSelType = GetLowVariableSelType(iSelValue)

        End Select
        lKey = lLowExt
        lText = iSelValue.ValueLowText

        ' A missing or blank text falls back to the key in single quotes; for example, key "1000"
        ' with no text gives the text "'1000'".
        If lText Is Nothing OrElse Trim(lText) = "" Then
            lText = "'" & lKey & "'"
        End If
        If lSelType = SelUISelectionType.FixValueRange OrElse lSelType = SelUISelectionType.VariableRange Then
            Dim lLowText As String
            Dim lHighText As String
            ' Keys are always filled
            lLowText = iSelValue.ValueLowText
            lHighText = iSelValue.ValueHighText
            ' Only BT builds a two-part key; other range operators such as GE or LT show their low
            ' end only. Example: BT with low "1000" and high "2000" gives the key "1000 - 2000",
            ' and with both texts empty the text is "'1000' - '2000'".
            If iSelValue.ValueOperator = "BT" Then
                lKey = lLowExt & " - " & lHighExt
            Else
                lKey = lLowExt
            End If

            If lLowText Is Nothing OrElse Trim(lLowText).Length < 1 Then
                lLowText = "'" & lLowExt & "'"
            End If

            If lHighText Is Nothing OrElse Trim(lHighText).Length < 1 Then
                lHighText = "'" & lHighExt & "'"
            End If

            If iSelValue.ValueOperator = "BT" Then
                lText = lLowText & " - " & lHighText
            Else
                lText = lLowText
            End If
        ElseIf lSelType = SelUISelectionType.FixLeafNode OrElse _
                lSelType = SelUISelectionType.FixParentNode OrElse _
                lSelType = SelUISelectionType.VariableNode Then
            ' Bug 1235162
            Dim lHierKey As String
            Dim lHierText As String
            ' Node types get the hierarchy description appended in parentheses. GetVarHierExt
            ' returns an empty string when there is no fixed or variable hierarchy name, and then
            ' nothing is appended. Example: key "N1" under hierarchy ext "H1" becomes "N1 ( H1 )
            ' ".
            lHierKey = GetVarHierExt(iSelValue)
            lHierText = GetVarHierText(iSelValue)

            If Trim(lHierKey) <> "" Then    ' Atleast Hier Name is filled
                lKey = lKey & " ( " & lHierKey & " ) "
                lText = lText & " ( " & lHierText & " ) "
            End If

        End If
        ' The fourth constructor argument is True exactly when the value's sign converts to
        ' Negative.
        lIsIncluded = (SELConvert.ToSignType(iSelValue.ValueSign) = SELTSignType.Negative)
        lSelItem = New SelUISelectionItem(lSelType, lKey, lText, lIsIncluded, SELConvert.ToOperatorType(iSelValue.ValueOperator), iSelValue)

        ' A shift counts only when it is a non-empty string other than "0". In that case
        ' GetOffsetText rebuilds Key and Text from the value in the item's Tag, and the range or
        ' hierarchy formatting computed above is replaced by the offset form.
        If ((iSelValue.ShiftLow <> "" AndAlso iSelValue.ShiftLow <> "0") _
                OrElse (iSelValue.ShiftHigh <> "" AndAlso iSelValue.ShiftHigh <> "0")) Then
            lSelItem.HasOffset = True
            GetOffsetText(lSelItem, iConcatenated, iCompoundChar)
        End If

        Return lSelItem
    End Function


    '****************************************************************************
    ' Name    : GetVarHierText
    ' Class   : cSelUIUtil
    '****************************************************************************
    Friend Shared Function GetVarHierText(ByVal iValue As ISelFullSelectedValue) As String
        ' Returns an empty string for Nothing, or when the hierarchy name is neither fixed nor a
        ' variable. Otherwise it returns "text , version , date", and each part after the name
        ' appears only when present.
        Dim lTempText As String = ""
        Dim lVersText As String
        Dim lDateText As String
        lDateText = ""
        lVersText = ""
        If iValue Is Nothing OrElse _
            (iValue.HierNameFlag <> SELTLowHighFlag.Value AndAlso _
            iValue.HierNameFlag <> SELTLowHighFlag.Variable) Then

            GetVarHierText = lTempText
        Else
            ' A missing hierarchy text falls back to the technical name in quotes.
            lTempText = iValue.HierText

            If lTempText Is Nothing OrElse lTempText = "" Then
                lTempText = "'" & iValue.HierName & "'"
            End If

            ' Bug 1297733
            If iValue.HierVersion IsNot Nothing AndAlso _
                Trim(iValue.HierVersion) <> "" Then

                ' The version part is added only when the internal version is non-blank. It uses
                ' the version text, or the quoted external version when that text is empty.
                ' Example: name "H1" with no text and version ext "001" with no text gives "'H1' ,
                ' '001'".
                lVersText = iValue.HierVersionText
                If lVersText = "" Then
                    lVersText = "'" & iValue.HierVersionExt & "'"
                End If

                lTempText = lTempText & " , " & lVersText

            End If

            ' Bug 1297733
            If iValue.HierDateToText IsNot Nothing AndAlso _
                Trim(iValue.HierDateToText) <> "" AndAlso iValue.TempHierValue Is Nothing Then

                ' HierDateToText is used only when no TempHierValue is set. A non-blank
                ' TempHierValue is used instead, and both are quoted. A TempHierValue that is set
                ' but blank suppresses the date part entirely, because the first test needs it to
                ' be Nothing and the second needs it non-blank.
                lDateText = iValue.HierDateToText
                lDateText = "'" & iValue.HierDateToText & "'"
            ElseIf iValue.TempHierValue IsNot Nothing AndAlso Trim(iValue.TempHierValue) <> "" Then
                lDateText = iValue.TempHierValue
                lDateText = "'" & iValue.TempHierValue & "'"
            End If

            ' Bug 30399 (BICS Issue 10)

            If lDateText <> "''" AndAlso lDateText <> "" Then
                ' Adds the date part only when one of the branches above produced it.
                lTempText = lTempText & " , " & lDateText
            End If

            GetVarHierText = lTempText
        End If
    End Function
    '****************************************************************************
    ' Name    :   GetVarHierExt
    ' Class   :   cSelUIUtil
    '****************************************************************************
    Friend Shared Function GetVarHierExt(ByVal iValue As ISelFullSelectedValue) As String
        ' Key counterpart of GetVarHierText, with the same Nothing and flag test returning an
        ' empty string, but the parts stay unquoted. Example: name ext "H1" and version ext "001"
        ' give "H1 , 001".
        Dim lTempExt As String = ""

        If iValue Is Nothing OrElse _
            (iValue.HierNameFlag <> SELTLowHighFlag.Value AndAlso _
                iValue.HierNameFlag <> SELTLowHighFlag.Variable) Then

            GetVarHierExt = lTempExt
        Else
            ' Prefers the external hierarchy name and falls back to the technical name when the
            ' external name is blank.
            If iValue.HierNameExt IsNot Nothing AndAlso Trim(iValue.HierNameExt) <> "" Then
                lTempExt = iValue.HierNameExt
            Else
                lTempExt = iValue.HierName
            End If

            ' Bug 1297733
            If iValue.HierVersionExt IsNot Nothing AndAlso _
                Trim(iValue.HierVersionExt) <> "" Then

                ' The version part is appended only when the external version is non-blank.
                lTempExt = lTempExt & " , " & iValue.HierVersionExt
            End If

            ' Bug 1291104
            If iValue.HierDateToExt IsNot Nothing AndAlso _
                Trim(iValue.HierDateToExt) <> "" AndAlso iValue.TempHierValue Is Nothing Then

                ' Uses the same precedence as the text version: the external DateTo only when
                ' TempHierValue is Nothing, otherwise a non-empty TempHierValue.
                lTempExt = lTempExt & " , " & iValue.HierDateToExt
            ElseIf iValue.TempHierValue IsNot Nothing AndAlso iValue.TempHierValue <> "" Then
                lTempExt = lTempExt & " , " & iValue.TempHierValue
            End If

            GetVarHierExt = lTempExt
        End If
    End Function

    '****************************************************************************
    ' Summary : Builds selectionvalue BtBtw Hierarchy and infoobject
    '****************************************************************************
    Friend Shared Function ToHierarchySelectionValue( _
                ByVal iHierarchy As ISelHierarchy, _
                ByVal iInfoObject As ISelInfoObject, _
                Optional ByVal iTakeQueryDate As Boolean = False) As ISelFullSelectedValue
        Dim lValue As ISelFullSelectedValue

        ' Returns Nothing when either input is Nothing. The value built below carries only a
        ' hierarchy: LowFlag Nothing and a fixed hierarchy name. It therefore describes the whole
        ' hierarchy, not a node in it.
        If iHierarchy Is Nothing OrElse iInfoObject Is Nothing Then
            Return Nothing
        End If

        lValue = New SelSelectedValue
        lValue.LowFlag = SELTLowHighFlag.Nothing
        lValue.HierNameFlag = SELTLowHighFlag.Value
        lValue.HierName = iHierarchy.TechName

        Dim lDisplayText As String = iHierarchy.DisplayText
        ' The display text falls back to the technical name when blank.
        If lDisplayText IsNot Nothing AndAlso Trim(lDisplayText) <> String.Empty Then
            lValue.HierText = lDisplayText
        Else
            lValue.HierText = iHierarchy.TechName
        End If

        ' Date information is set only for InfoObjects that are time dependent or structure time
        ' dependent. A non-empty DateTo takes precedence, and TempHierValue is copied only when
        ' DateTo is empty.
        If iInfoObject.IsTimeDependent OrElse iInfoObject.IsStructureTimeDependent Then
            If iHierarchy.DateTo IsNot Nothing AndAlso iHierarchy.DateTo <> "" Then
                lValue.HierDateToFlag = SELTLowHighFlag.Value

                ' With iTakeQueryDate the date flag stays Value, but all three date fields are
                ' cleared. Otherwise the internal field takes DateTo, and both the external and
                ' the text fields take DateToExt.
                If iTakeQueryDate Then
                    lValue.HierDateTo = ""
                    lValue.HierDateToExt = ""
                    lValue.HierDateToText = ""
                Else
                    lValue.HierDateTo = iHierarchy.DateTo
                    lValue.HierDateToExt = iHierarchy.DateToExt
                    lValue.HierDateToText = iHierarchy.DateToExt
                End If

            ElseIf iHierarchy.TempHierValue IsNot Nothing AndAlso iHierarchy.TempHierValue <> "" Then
                lValue.TempHierValue = iHierarchy.TempHierValue
                lValue.TempHierFlag = SELTLowHighFlag.Value
            End If

        End If

        ' The version is set only for version-dependent InfoObjects and only when the hierarchy
        ' has one. The same version string fills the internal, external and text fields.
        If iInfoObject.IsVersionDependent Then
            If iHierarchy.Version IsNot Nothing AndAlso iHierarchy.Version <> "" Then
                lValue.HierVersionFlag = SELTLowHighFlag.Value
                lValue.HierVersion = iHierarchy.Version
                lValue.HierVersionExt = iHierarchy.Version
                lValue.HierVersionText = iHierarchy.Version
            End If
        End If

        Return lValue
    End Function
    '****************************************************************************
    ' Summary :917908
    '****************************************************************************
    Friend Shared Sub GetOffsetText(ByVal cSelItem As SelUISelectionItem, ByVal iConcatenated As Boolean, ByVal iCompoundChar As Boolean)
        Dim lSelValue As ISelFullSelectedValue
        Dim lLowText As String = ""
        Dim lLowExt As String = ""
        Dim lHighText As String = ""
        Dim lHighExt As String = ""

        ' Does nothing unless the item's Tag is a full selected value. The low part is always
        ' rebuilt and written to Key and Text. A BT operator then appends the high part,
        ' overwriting those two properties with the "low - high" form.
        If TypeOf cSelItem.Tag Is ISelFullSelectedValue Then
            lSelValue = CType(cSelItem.Tag, ISelFullSelectedValue)

            lLowText = lSelValue.ValueLowText
            lLowExt = lSelValue.ValueLowExt
            lHighText = lSelValue.ValueHighText
            lHighExt = lSelValue.ValueHighExt

            GetLowOffsetText(lSelValue, iConcatenated, iCompoundChar, lLowText, lLowExt)
            cSelItem.Key = lLowExt
            cSelItem.Text = lLowText

            ' The operator is converted through SELConvert here, while ToSelectionItem compares
            ' the raw string "BT". Example: low variable V1 with shift 1 and high variable V2 with
            ' shift -1 gives the key "(V1)+1 - (V2)-1".
            If SELConvert.ToOperatorType(lSelValue.ValueOperator) = SELTOperatorType.BT Then
                GetHighOffsetText(lSelValue, iConcatenated, iCompoundChar, lHighText, lHighExt)
                cSelItem.Key = lLowExt & " - " & lHighExt
                cSelItem.Text = lLowText & " - " & lHighText
            End If
        End If

    End Sub
    ''****************************************************************************
    ' Summary : 917908
    '****************************************************************************
    Private Shared Sub GetLowOffsetText(ByVal iValue As ISelFullSelectedValue, ByVal iConcatenated As Boolean, ByVal iCompoundChar As Boolean, ByRef cLowText As String, ByRef cLowExt As String)
        Dim lCount As Integer = 0
        ' Selects the external form by the same compound/concatenated rule as ToSelectionItem, so
        ' the key matches the one built there. An empty low text is replaced by the quoted key.
        cLowExt = iValue.ValueLowExt
        If iCompoundChar = True Then
            If Not iConcatenated Then
                cLowExt = iValue.ValueLowExtNC
            End If
        End If

        If cLowText Is Nothing OrElse cLowText = "" Then
            cLowText = "'" & cLowExt & "'"
        End If

        ' A shift is drawn only when the low part is a variable. A non-numeric shift leaves lCount
        ' at 0, so nothing is added. A positive shift appends the original string after "+", and a
        ' negative one appends its CInt form. Examples: "2" gives "(V1)+2" and "-2" gives
        ' "(V1)-2". A numeric shift beyond the Integer range makes CInt throw an
        ' OverflowException.
        If iValue.LowFlag = SELTLowHighFlag.Variable Then
            If iValue.ShiftLow <> "" Then
                If IsNumeric(iValue.ShiftLow) Then
                    lCount = CInt(iValue.ShiftLow)
                End If

                If lCount > 0 Then
                    cLowText = "(" & cLowText & ")+" & iValue.ShiftLow
                    cLowExt = "(" & cLowExt & ")+" & iValue.ShiftLow
                ElseIf lCount < 0 Then
                    cLowText = "(" & cLowText & ")" & CStr(CInt(iValue.ShiftLow))
                    cLowExt = "(" & cLowExt & ")" & CStr(CInt(iValue.ShiftLow))
                End If
            End If
        End If

    End Sub
    '****************************************************************************
    ' Summary : 917908
    '****************************************************************************
    Private Shared Sub GetHighOffsetText(ByVal iValue As ISelFullSelectedValue, ByVal iConcatenated As Boolean, ByVal iCompoundChar As Boolean, ByRef cHighText As String, ByRef cHighExt As String)
        Dim lCount As Integer = 0
        ' Mirrors GetLowOffsetText for the upper end. HighFlag and ShiftHigh decide the
        ' decoration, and the compound/concatenated rule selects ValueHighExtNC.
        cHighExt = iValue.ValueHighExt
        If iCompoundChar = True Then
            If Not iConcatenated Then
                cHighExt = iValue.ValueHighExtNC
            End If

        End If

        If cHighText Is Nothing OrElse cHighText = "" Then
            cHighText = "'" & cHighExt & "'"
        End If

        If iValue.HighFlag = SELTLowHighFlag.Variable Then
            If iValue.ShiftHigh <> "" Then
                If IsNumeric(iValue.ShiftHigh) Then
                    lCount = CInt(iValue.ShiftHigh)
                End If

                If lCount > 0 Then
                    cHighText = "(" & cHighText & ")+" & iValue.ShiftHigh
                    cHighExt = "(" & cHighExt & ")+" & iValue.ShiftHigh
                ElseIf lCount < 0 Then
                    cHighText = "(" & cHighText & ")" & CStr(CInt(iValue.ShiftHigh))
                    cHighExt = "(" & cHighExt & ")" & CStr(CInt(iValue.ShiftHigh))
                End If
            End If
        End If

    End Sub


    '****************************************************************************
    ' Summary : Internal structure ValueFlag is converted to SelUISelctiontype
    ' Note    : Contrary to BI's API, for the UI, we do not differentiate IdenticalSign.
    '           if true, it will be treated as OperatorType "EQ"
    '****************************************************************************
    Friend Shared Function ToSelectionItem(
                ByVal iPersValue As ISelPersonalValue,
                Optional ByVal iCompoundChar As Boolean = False,
                Optional ByVal iConcatenated As Boolean = False, Optional ByVal iexecutionMode As SELTExecutionMode = SELTExecutionMode.VB) As SelUISelectionItem
        Dim lSelType As SelUISelectionType
        Dim lIsIncluded As Boolean

        ' The optional flags come in the order compound then concatenated, the reverse of the
        ' full-value overload. Concatenated values are classified exactly like plain values. An
        ' unknown low flag shows an information message and still builds an item, with lSelType
        ' left at the enum default.
        Select Case iPersValue.LowFlag
            Case SELTPersValFlag.Value
                lSelType = GetLowValuePersType(iPersValue)
            Case SELTPersValFlag.ConcatenatedValue
                lSelType = GetLowValuePersType(iPersValue)
            Case SELTPersValFlag.Variable
                lSelType = GetLowVariablePersType(iPersValue)
            Case SELTPersValFlag.Hierarchy
                lSelType = GetHierPersType(iPersValue)
            Case SELTPersValFlag.Compound
                lSelType = SelUISelectionType.Compound
            Case Else
                SELErrorHandler.ShowInformation(" Not a valid Personal Value ")
        End Select

        ' The fourth constructor argument is True exactly when the personal value's sign is
        ' Negative.
        lIsIncluded = (iPersValue.Sign = SELTSignType.Negative)
        ' The default mode here is VB, so by default the key is always TechName. Only outside VB
        ' mode, for a compound, non-concatenated, non-hierarchy value, does the key switch to the
        ' NC external value. The display text is always the personal value's DisplayText.
        If iexecutionMode <> SELTExecutionMode.VB Then
            If iCompoundChar = True And iConcatenated = False And iPersValue.LowFlag <> SELTPersValFlag.Hierarchy Then
                Return New SelUISelectionItem(lSelType, iPersValue.LowExternalValueNC, iPersValue.DisplayText, lIsIncluded, iPersValue.Operator, iPersValue)
            Else
                Return New SelUISelectionItem(lSelType, iPersValue.TechName, iPersValue.DisplayText, lIsIncluded, iPersValue.Operator, iPersValue)
            End If
        Else
            Return New SelUISelectionItem(lSelType, iPersValue.TechName, iPersValue.DisplayText, lIsIncluded, iPersValue.Operator, iPersValue)
        End If
    End Function

    '****************************************************************************
    ' Summary : Date cannot be selected directly. They are only selected from value help.
    '           Therefore : only if a date is set coming out of value help, this
    '           function will be called.
    '****************************************************************************
    Friend Shared Function ToSelectionItem(ByVal piDate As Date) As SelUISelectionItem
        Dim lIsIncluded As Boolean = False
        Dim lKey, lText As String

        ' The key uses the fixed yyyyMMdd pattern, while the text uses the current culture's short
        ' date pattern ("d"). The Date itself becomes the Tag, so ConvertSelectionItem cannot cast
        ' this item back to a full selected value.
        lKey = piDate.ToString("yyyyMMdd")
        lText = piDate.ToString("d")
        Return New SelUISelectionItem(SelUISelectionType.FixValue, lKey, lText, lIsIncluded, SELTOperatorType.EQ, piDate)
    End Function

#End Region
    '****************************************************************************
    ' Summary : Transforms SELTPresentation into SelUIDisplaymode
    ' Note    : contrary to BI's API, for the UI, we do not differentiate Default.
    '****************************************************************************
    Friend Shared Function ToUIDisplayMode(
                ByVal iPresentation As SELTPresentation) As SelUIDisplayMode
        ' Matches members with crossed names: TextAndKey maps to KeyText and KeyAndText maps to
        ' TextKey. Any other presentation, including Default, maps to SelUIDisplayMode.Default.
        Select Case iPresentation
            Case SELTPresentation.Key
                Return SelUIDisplayMode.Key
            Case SELTPresentation.TextAndKey
                Return SelUIDisplayMode.KeyText
            Case SELTPresentation.Text
                Return SelUIDisplayMode.Text
            Case SELTPresentation.KeyAndText
                Return SelUIDisplayMode.TextKey
            Case Else
                Return SelUIDisplayMode.Default
        End Select
    End Function

    '****************************************************************************
    ' Summary : SelUIDisplaymode into SELTPresentation
    '****************************************************************************
    Friend Shared Function ToPresentationType(
                ByVal iMode As SelUIDisplayMode) As SELTPresentation
        ' Inverse of ToUIDisplayMode for the four concrete modes. Default and anything else map to
        ' SELTPresentation.Nothing, not to a default presentation.
        Select Case iMode
            Case SelUIDisplayMode.Key
                Return SELTPresentation.Key
            Case SelUIDisplayMode.KeyText
                Return SELTPresentation.TextAndKey
            Case SelUIDisplayMode.Text
                Return SELTPresentation.Text
            Case SelUIDisplayMode.TextKey
                Return SELTPresentation.KeyAndText
            Case Else
                Return SELTPresentation.Nothing
        End Select
    End Function

    '****************************************************************************
    ' Summary : Function to return an Array of SelPersFilterCondition based on Context
    ' Note    :Now Verify for SingleXAttr and MulitipleXAttr & MulitipleInfoObj
    '****************************************************************************
    Friend Shared Function GetFilterConditions(
                ByVal iTool As SelUIToolType, _
                ByVal iView As SelUIViewType, _
                ByVal iMultiplicity As SELTMultiplicity, _
                ByVal iHierMultiplicity As SELTMultiplicity, _
                Optional ByVal iOnlyIntervals As Boolean = False, _
                Optional ByVal iOnlyConcatenatedValues As Boolean = False, _
                Optional ByVal iVariables As Boolean = False) As SelPersFilterCondition()

        ' Eleven slots (indices 0 to 10) are allocated, and lLastIdx counts the filled ones. No
        ' branch fills more than four. One lfilter object is reconfigured for each entry, so a
        ' property that a branch does not set keeps the value from the previous entry.
        Dim lFilterConditions(10) As SelPersFilterCondition
        Dim lLastIdx As Integer = 0
        Dim lfilter As New SelPersFilterCondition()


        Select Case iTool

            Case SelUIToolType.SingleValues
                If iView = SelUIViewType.FixValues Then

                    ' Fixed values use the concatenated flag when only concatenated values are
                    ' wanted. Single multiplicity selects SVAR and anything else ALL, and
                    ' iOnlyIntervals then overrides both with INT.
                    If iOnlyConcatenatedValues Then
                        lfilter.ValueFlag = SELTPersValFlag.ConcatenatedValue
                    Else
                        lfilter.ValueFlag = SELTPersValFlag.Value
                    End If

                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR

                    Else
                        lfilter.ParameterSelection = SELTParameterSelection.ALL
                    End If

                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If
                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(0) = lfilter

                    lLastIdx += 1

                    ' A hierarchy entry follows unless hierarchies are not allowed (NoVB). Its
                    ' parameter selection follows the hierarchy multiplicity by the same
                    ' SVAR/ALL/INT rule. Example: values Multiple and hierarchy Single, without
                    ' intervals, give two entries: Value/ALL and Hierarchy/SVAR.
                    If iHierMultiplicity <> SELTMultiplicity.NoVB Then
                        lfilter.ValueFlag = SELTPersValFlag.Hierarchy

                        If iHierMultiplicity = SELTMultiplicity.Single Then
                            lfilter.ParameterSelection = SELTParameterSelection.SVAR

                        Else
                            lfilter.ParameterSelection = SELTParameterSelection.ALL
                        End If

                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If
                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter

                        lLastIdx += 1
                    End If

                ElseIf iView = SelUIViewType.AutoValues Or iView = SelUIViewType.Variables Then
                    ' Automatic values and variables both produce a single variable entry with the
                    ' same multiplicity rule.
                    lfilter.ValueFlag = SELTPersValFlag.Variable
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR
                    Else
                        lfilter.ParameterSelection = SELTParameterSelection.ALL
                    End If

                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If
                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(lLastIdx) = lfilter
                    lLastIdx += 1
                End If


            Case SelUIToolType.ValueRanges
                If iView = SelUIViewType.FixValues Then

                    If iOnlyConcatenatedValues Then
                        lfilter.ValueFlag = SELTPersValFlag.ConcatenatedValue
                    Else
                        lfilter.ValueFlag = SELTPersValFlag.Value
                    End If

                    ' Range tool: parameter selection is set only to INT, for single multiplicity
                    ' or when intervals are requested. Otherwise it keeps the value lfilter had
                    ' when constructed.
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(0) = lfilter

                    lLastIdx += 1

                ElseIf iView = SelUIViewType.AutoValues Or iView = SelUIViewType.Variables Then
                    lfilter.ValueFlag = SELTPersValFlag.Variable
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT

                    End If

                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(lLastIdx) = lfilter
                    lLastIdx += 1
                End If

            Case SelUIToolType.Favorites
                If iView = SelUIViewType.FixValues Then

                    If iOnlyConcatenatedValues Then
                        lfilter.ValueFlag = SELTPersValFlag.ConcatenatedValue
                    Else
                        lfilter.ValueFlag = SELTPersValFlag.Value
                    End If

                    ' Favorites differ from single values: a non-single multiplicity leaves the
                    ' parameter selection unchanged instead of setting ALL. The hierarchy entry
                    ' below likewise keeps the value entry's parameter selection unless the
                    ' hierarchy multiplicity is Single or intervals are requested.
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR

                    End If
                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(0) = lfilter

                    lLastIdx += 1

                    If iHierMultiplicity <> SELTMultiplicity.NoVB Then
                        lfilter.ValueFlag = SELTPersValFlag.Hierarchy

                        If iHierMultiplicity = SELTMultiplicity.Single Then
                            lfilter.ParameterSelection = SELTParameterSelection.SVAR
                        End If

                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If

                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter
                        lLastIdx += 1
                    End If

                    ' The comparison relies on the enum's numeric order, with members above Single
                    ' treated as multiple. A compound entry is added when either values or
                    ' hierarchies allow more than one, and it is always ALL or, with intervals,
                    ' INT.
                    If iMultiplicity > SELTMultiplicity.Single OrElse iHierMultiplicity > SELTMultiplicity.Single Then
                        lfilter.ValueFlag = SELTPersValFlag.Compound
                        lfilter.ParameterSelection = SELTParameterSelection.ALL
                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If
                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter
                        lLastIdx += 1
                    End If

                    ' Variables are appended to the fixed-value entries only when the caller asks
                    ' for them; GetFilterConditions(iTool, iContext) does so in VB mode when the
                    ' selection object allows variables.
                    If iVariables Then
                        lfilter.ValueFlag = SELTPersValFlag.Variable
                        If iMultiplicity = SELTMultiplicity.Single Then
                            lfilter.ParameterSelection = SELTParameterSelection.SVAR
                        End If

                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If

                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter
                        lLastIdx += 1
                    End If
                ElseIf iView = SelUIViewType.AutoValues Or iView = SelUIViewType.Variables Then
                    lfilter.ValueFlag = SELTPersValFlag.Variable
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR
                    End If
                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If
                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(lLastIdx) = lfilter
                    lLastIdx += 1
                End If

            Case SelUIToolType.History
                If iView = SelUIViewType.FixValues Then

                    ' History builds the same entries by the same rules as Favorites.
                    If iOnlyConcatenatedValues Then
                        lfilter.ValueFlag = SELTPersValFlag.ConcatenatedValue
                    Else
                        lfilter.ValueFlag = SELTPersValFlag.Value
                    End If

                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR

                    End If
                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(lLastIdx) = lfilter

                    lLastIdx += 1

                    If iHierMultiplicity <> SELTMultiplicity.NoVB Then
                        lfilter.ValueFlag = SELTPersValFlag.Hierarchy

                        If iHierMultiplicity = SELTMultiplicity.Single Then
                            lfilter.ParameterSelection = SELTParameterSelection.SVAR

                        End If

                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If

                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter
                        lLastIdx += 1
                    End If

                    'To display compound, either in Multiple or Interval mode they must be shown
                    If iMultiplicity > SELTMultiplicity.Single OrElse iHierMultiplicity > SELTMultiplicity.Single Then
                        lfilter.ValueFlag = SELTPersValFlag.Compound
                        lfilter.ParameterSelection = SELTParameterSelection.ALL
                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If
                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter
                        lLastIdx += 1
                    End If
                    If iVariables Then
                        lfilter.ValueFlag = SELTPersValFlag.Variable
                        If iMultiplicity = SELTMultiplicity.Single Then
                            lfilter.ParameterSelection = SELTParameterSelection.SVAR

                        End If

                        If iOnlyIntervals Then
                            lfilter.ParameterSelection = SELTParameterSelection.INT
                        End If

                        lfilter.Sign = SELTSignType.Positive
                        lFilterConditions(lLastIdx) = lfilter

                        lLastIdx += 1
                    End If

                ElseIf iView = SelUIViewType.AutoValues Or iView = SelUIViewType.Variables Then
                    lfilter.ValueFlag = SELTPersValFlag.Variable
                    If iMultiplicity = SELTMultiplicity.Single Then
                        lfilter.ParameterSelection = SELTParameterSelection.SVAR

                    End If

                    If iOnlyIntervals Then
                        lfilter.ParameterSelection = SELTParameterSelection.INT
                    End If

                    lfilter.Sign = SELTSignType.Positive
                    lFilterConditions(lLastIdx) = lfilter

                    lLastIdx += 1
                End If
            Case Else
                ' An unknown tool type discards the array.
                lFilterConditions = Nothing
        End Select

        ' Cuts the array to the number of filled entries. Example: three entries leave lLastIdx at
        ' 3, so it becomes 2 and the array keeps indices 0 to 2. With no entries, or after the
        ' array was set to Nothing, ReDim Preserve(0) yields a one-element array whose only
        ' element is the type's default.
        If lLastIdx > 0 Then
            lLastIdx -= 1 'cut the last idx with 1
        End If
        ReDim Preserve lFilterConditions(lLastIdx)

        Return lFilterConditions




    End Function
    '************************************************************************************************************
    ' Summary :Function to return an Array of SelPersFilterCondition based on Context
    '************************************************************************************************************
    Friend Shared Function GetFilterConditions(ByVal iTool As SelUIToolType, ByVal iContext As ISelContext) As SelPersFilterCondition()
        Dim lView As SelUIViewType
        Dim lMultiplicity As SELTMultiplicity
        Dim lHierMultiplicity As SELTMultiplicity

        Dim lCheckMultiplicity As Boolean = False

        ' Fix for note 1464059
        If iContext.SelectionObject.RangeMultiplicity > 0 AndAlso iContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.NoVB AndAlso iContext.SelectionObject.HierMultiplicity = SELTMultiplicity.NoVB Then
            lView = SelUIViewType.FixValues
            lMultiplicity = iContext.SelectionObject.RangeMultiplicity
            lHierMultiplicity = iContext.SelectionObject.HierMultiplicity
            lCheckMultiplicity = True
        ElseIf iContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.NoVB AndAlso iContext.SelectionObject.HierMultiplicity > 0 Then
            lView = SelUIViewType.FixValues
            lMultiplicity = iContext.SelectionObject.ValueMultiplicity
            lHierMultiplicity = iContext.SelectionObject.HierMultiplicity
        Else
            lView = SelUIViewType.FixValues
            lMultiplicity = iContext.SelectionObject.ValueMultiplicity
            lHierMultiplicity = iContext.SelectionObject.HierMultiplicity

        End If

        ' In VB mode with variables allowed, the request sets iVariables, so Favorites and History
        ' also return a variable entry. Other modes use the optional defaults.
        If iContext.ExecutionMode = SELTExecutionMode.VB AndAlso iContext.SelectionObject.AllowVariables Then
            Return GetFilterConditions(iTool, lView, lMultiplicity, lHierMultiplicity, lCheckMultiplicity, False, True)
        Else
            Return GetFilterConditions(iTool, lView, lMultiplicity, lHierMultiplicity, lCheckMultiplicity)
        End If
    End Function
    ' Function for DropDown Range, to retrieve the only Variables
    Friend Shared Function GetDDFilterConditions(ByVal iContext As ISelContext) As SelPersFilterCondition()
        ' Returns Nothing when there is no context or selection object.
        If iContext Is Nothing OrElse iContext.SelectionObject Is Nothing Then
            Return Nothing
        End If
        Dim lToolType As SelUIToolType
        Dim lView As SelUIViewType
        Dim lMultiplicity, lHMultiplicity As SELTMultiplicity
        Dim lCheckMultiplicity As Boolean = False
        'Here no need to check for IF condition, pass only AttributeInfo
        If Not iContext.SelectionObject.AllowVariables Then
            ' Without variables the drop-down uses the single-values tool and FixValues view. In
            ' the range-only case the value multiplicity (NoVB there) is passed, and interval-only
            ' filtering is switched on.
            lToolType = SelUIToolType.SingleValues
            If iContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.NoVB AndAlso iContext.SelectionObject.RangeMultiplicity > 0 AndAlso iContext.SelectionObject.HierMultiplicity = SELTMultiplicity.NoVB Then
                lView = SelUIViewType.FixValues
                lMultiplicity = iContext.SelectionObject.ValueMultiplicity
                lHMultiplicity = iContext.SelectionObject.HierMultiplicity
                lCheckMultiplicity = True
            ElseIf iContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.NoVB AndAlso iContext.SelectionObject.HierMultiplicity > 0 Then
                lView = SelUIViewType.FixValues
                lMultiplicity = iContext.SelectionObject.ValueMultiplicity
                lHMultiplicity = iContext.SelectionObject.HierMultiplicity
            Else
                lView = SelUIViewType.FixValues
                lMultiplicity = iContext.SelectionObject.ValueMultiplicity
                lHMultiplicity = iContext.SelectionObject.HierMultiplicity
            End If
        Else
            ' With variables allowed but values not, only variable entries are requested.
            If Not iContext.SelectionObject.AllowValues Then
                lToolType = SelUIToolType.SingleValues
                lView = SelUIViewType.Variables
                lMultiplicity = iContext.SelectionObject.ValueMultiplicity
            End If
        End If
        ' When variables and values are both allowed, neither branch above assigns the tool type,
        ' view or multiplicities, so their enum defaults are passed.
        Return GetFilterConditions(lToolType, lView, lMultiplicity, lHMultiplicity, lCheckMultiplicity)
    End Function

#Region "Hierarchy treatment"
    '****************************************************************************
    ' Summary : Hierarchy version + date
    ' Note    : different options :
    '               - hierarchy version is not known in hierarchyselectionvalue
    '               - hierarchynode isn't a particulare version of the hierarchy
    '                 selected in the VH
    '               - DateTo has a dynamical setting, like !key date, it must be replaced
    '                 either by the real key date, either by the evaluated key date
    '****************************************************************************
    Friend Shared Sub GetBestMatchedHierarchy(ByRef cHierarchy As ISelHierarchy, ByVal iHierarchies As ISelHierarchies, ByVal iValueSource As ISelGetMetaData)
        Dim lHierarchy As ISelHierarchy = Nothing
        Dim lValue As ISelFullSelectedValue
        ' cHierarchy is ByRef and is replaced by the matching entry of iHierarchies, or by Nothing
        ' when none matches. Nothing is done when either argument is Nothing.
        If cHierarchy IsNot Nothing AndAlso iHierarchies IsNot Nothing Then


            ' A missing internal DateTo is filled by converting DateToExt with
            ' ConvertFromExternalToInternal and taking the internal low value. This happens only
            ' when the conversion returns a single value.
            If (cHierarchy.DateTo Is Nothing OrElse cHierarchy.DateTo = "") Then
                If (cHierarchy.DateToExt IsNot Nothing AndAlso cHierarchy.DateToExt <> "") Then
                    lValue = ConvertFromExternalToInternal("0DATE", cHierarchy.DateToExt, iValueSource)
                    If lValue IsNot Nothing Then
                        cHierarchy.DateTo = lValue.ValueLowInt
                    End If
                End If
            End If

            ' A candidate must match both technical name and version. The dates are compared as
            ' strings (binary order under the default Option Compare), and only candidates dated
            ' on or after the requested date are taken.
            For Each lHier As ISelHierarchy In iHierarchies
                If lHier.TechName = cHierarchy.TechName AndAlso _
                   lHier.Version = cHierarchy.Version Then
                    If cHierarchy.DateTo <= lHier.DateTo Then
                        ' An exact date match copies the key-date flag and the TempHierValue, and
                        ' ends the search. The SID is copied only when it is set and is neither ""
                        ' nor "0", otherwise the candidate keeps its own.
                        If lHier.DateTo = cHierarchy.DateTo Then
                            lHier.UseKeyDate = cHierarchy.UseKeyDate
                            lHier.HierSID = IIf(cHierarchy.HierSID IsNot Nothing AndAlso cHierarchy.HierSID <> "0" AndAlso cHierarchy.HierSID <> "", cHierarchy.HierSID, lHier.HierSID).ToString
                            lHier.TempHierValue = cHierarchy.TempHierValue
                            lHierarchy = lHier
                            Exit For
                        Else
                            ' A later-dated candidate takes the requested date, external date and
                            ' non-empty text date, the same flags and the SID under the same rule.
                            ' The loop continues, so a later matching candidate, or an exact
                            ' match, replaces it. The entries of iHierarchies are changed in
                            ' place.
                            lHier.DateTo = IIf(cHierarchy.DateTo <> "", cHierarchy.DateTo, lHier.DateTo).ToString
                            lHier.DateToExt = IIf(cHierarchy.DateToExt <> "", cHierarchy.DateToExt, lHier.DateToExt).ToString
                            lHier.UseKeyDate = cHierarchy.UseKeyDate
                            lHier.HierSID = IIf(cHierarchy.HierSID IsNot Nothing AndAlso cHierarchy.HierSID <> "0" AndAlso cHierarchy.HierSID <> "", cHierarchy.HierSID, lHier.HierSID).ToString
                            lHier.TempHierValue = cHierarchy.TempHierValue
                            If cHierarchy.TextDate <> "" Then
                                lHier.TextDate = cHierarchy.TextDate
                            End If
                            lHierarchy = lHier
                        End If
                    End If
                End If

            Next
            cHierarchy = lHierarchy
        End If

    End Sub

#End Region

#Region "Value Conversion"
    '****************************************************************************
    ' Summary : Converts an internal value into the external format
    '****************************************************************************
    Friend Shared Function ConvertFromInternalToExternal(ByVal iInfoobjectName As String, ByVal iIntValue As String, ByVal iValueSource As ISelGetMetaData) As ISelFullSelectedValue
        Dim lValueSource As ISelGetMetaData
        Dim lSelectedValues As ISelFullSelectedValues
        Dim lSelectedValue As ISelFullSelectedValue
        Dim lContext As ISelInfoObject

        ' A source whose variable support is Invalid skips the conversion, and the function
        ' returns Nothing through VB's default return value. A source that validates is used
        ' directly; otherwise DefaultValueSource does the work.
        If iValueSource.SupportsVariables <> SELTSupport.Invalid Then
            If iValueSource.SupportsValidations = SELTSupport.Valid Then
                lValueSource = iValueSource
            Else
                lValueSource = DefaultValueSource()
            End If

            lContext = SELContextFactory.GetDefaultContext(SELTCaller.Test, iInfoobjectName).SelectionObject
            ' A test-caller default context for the named InfoObject is flagged so the entered
            ' value is treated as internal format.
            lContext.UserEntryInInternalFormat = True

            lSelectedValues = New SelSelectedValues("dummy")
            lSelectedValue = New SelSelectedValue
            ' Wraps the internal value as one including EQ entry with a fixed low part, the shape
            ' ValidateHierSelections receives here.
            lSelectedValue.ValueLowInt = iIntValue
            lSelectedValue.ValueSign = "I"
            lSelectedValue.ValueOperator = "EQ"
            lSelectedValue.LowFlag = SELTLowHighFlag.Value
            lSelectedValues.Add(lSelectedValue)

            lValueSource.ValidateHierSelections(lContext, Nothing, lSelectedValues)

            ' Only a result of exactly one value is returned; none, several or a Nothing
            ' collection give Nothing.
            If lSelectedValues IsNot Nothing AndAlso lSelectedValues.Count = 1 Then
                Return lSelectedValues(0)
            Else
                Return Nothing
            End If
        End If
    End Function 'ConvertFromInternalToExternal


    '****************************************************************************
    ' Summary : Converts an external value into its internal format if possible.
    '****************************************************************************
    Friend Shared Function ConvertFromExternalToInternal(ByVal iInfoobjectName As String, ByVal iExtValue As String, ByVal iValueSource As ISelGetMetaData) As ISelFullSelectedValue
        Dim lValueSource As ISelGetMetaData
        Dim lSelectedValues As ISelFullSelectedValues
        Dim lRestPart As String = ""
        Dim lContext As ISelInfoObject

        ' Same source selection and Invalid fall-through as ConvertFromInternalToExternal.
        If iValueSource.SupportsVariables <> SELTSupport.Invalid Then
            If iValueSource.SupportsValidations = SELTSupport.Valid Then
                lValueSource = iValueSource
            Else
                lValueSource = DefaultValueSource()
            End If

            lContext = SELContextFactory.GetDefaultContext(SELTCaller.Test, iInfoobjectName).SelectionObject
            lSelectedValues = New SelSelectedValues("dummy")
            ' The external string is parsed against the InfoObject's default context. Whatever
            ' ValidateInputString places in lSelectedValues is inspected, and only a single result
            ' is returned.
            lValueSource.ValidateInputString _
                (iExtValue, lContext, Nothing, lSelectedValues, Nothing, lRestPart)

            If lSelectedValues IsNot Nothing AndAlso lSelectedValues.Count = 1 Then
                Return lSelectedValues(0)
            Else
                Return Nothing
            End If
        End If
    End Function
#End Region

    '****************************************************************************
    ' Summary : Validate an inputstring
    ' Note    : Get an SelFullSelectedValues object
    '****************************************************************************
    Friend Shared Function ValidateValuesForFileUpLoad(ByVal pDirectInputString As String, ByVal iInfoObject As ISelInfoObject, ByVal iValueSource As ISelGetMetaData, ByVal iAllowNonMasterDataValues As Boolean, ByVal iAllowContainsPattern As Boolean) As ISelFullSelectedValues
        Dim lMessage As String
        Dim lValueSource As ISelGetMetaData
        Dim lValues As ISelFullSelectedValues
        Dim lSelValue As ISelFullSelectedValue
        Dim lRestPart As String
        Dim lErrorValues As ISelFullSelectedValues
        Dim lOutOfMasterdataFilteredValues As ISelFullSelectedValues
        Dim lOutOfMasterdataRemovedValues As ISelFullSelectedValues

        ' Same source selection as the converters; an Invalid source makes the function return
        ' Nothing.
        If iValueSource.SupportsVariables <> SELTSupport.Invalid Then
            If iValueSource.SupportsValidations = SELTSupport.Valid Then
                lValueSource = iValueSource
            Else
                lValueSource = DefaultValueSource()
            End If
            ' Call BI with the Input string to get values
            lValueSource.ValidateInputString(pDirectInputString, iInfoObject, Nothing, lOutOfMasterdataFilteredValues, lValues, lRestPart)

            ' Both collections start empty for every call: errors collect rejected values, and the
            ' second collects every value that was kept from lValues.
            lErrorValues = New SelSelectedValues("dummy")
            lOutOfMasterdataRemovedValues = New SelSelectedValues("dummy")

            ' The accepted collection returned by ValidateInputString may be Nothing, so an empty
            ' one is created before values are added to it.
            If lOutOfMasterdataFilteredValues Is Nothing Then
                lOutOfMasterdataFilteredValues = New SelSelectedValues("dummy")
            End If

            ' Filter the invalid attributes and return the other values
            For Each lSelValue In lValues
                ' EQ and NE values are kept only if non-master-data values are allowed, and CP and
                ' NP patterns only if contains patterns are allowed; otherwise they become errors.
                ' Every other operator, such as BT or GE, is always kept.
                If (lSelValue.ValueOperator.Equals("EQ")) _
                    Or (lSelValue.ValueOperator.Equals("NE")) Then
                    If iAllowNonMasterDataValues Then
                        lOutOfMasterdataFilteredValues.Add(lSelValue)
                        lOutOfMasterdataRemovedValues.Add(lSelValue)
                    Else ' does not allow nonmasterdata values
                        lErrorValues.Add(lSelValue)
                    End If
                ElseIf (lSelValue.ValueOperator.Equals("CP")) _
                    Or (lSelValue.ValueOperator.Equals("NP")) Then
                    If iAllowContainsPattern Then
                        lOutOfMasterdataFilteredValues.Add(lSelValue)
                        lOutOfMasterdataRemovedValues.Add(lSelValue)
                    Else ' the customer does not want the Containspattern value to be taken.
                        lErrorValues.Add(lSelValue)
                    End If
                Else ' other operators are allowed
                    lOutOfMasterdataFilteredValues.Add(lSelValue)
                    lOutOfMasterdataRemovedValues.Add(lSelValue)
                End If

            Next lSelValue

            ' Show a message for the removed values
            lMessage = GetWarningString(lOutOfMasterdataRemovedValues)
            ' Kept values are listed in a warning and rejected values in an error. Both messages
            ' name the values by low external key.
            If lMessage <> "" Then
                SELErrorHandler.ShowWarning(lMessage, SELECTOR_MESSAGE_CLASS, SELECTOR_MESSAGE_NUMBER)
            End If
            lMessage = GetWarningString(lErrorValues)
            If lMessage <> "" Then
                SELErrorHandler.ShowError(lMessage, SELECTOR_MESSAGE_CLASS, SELECTOR_MESSAGE_NUMBER)
            End If
            ' The result holds what the source returned as accepted values plus the values kept
            ' from lValues, in that order.
            Return lOutOfMasterdataFilteredValues
        End If
    End Function

    '****************************************************************************
    ' Summary : Get a String of the error values
    '****************************************************************************
    Private Shared Function GetWarningString(ByVal iErrorValues As ISelFullSelectedValues) As String
        Dim lMessage As String = ""
        Dim lselValue As ISelFullSelectedValue

        ' Returns an empty string for Nothing or an empty collection, so callers can test for "".
        ' Example: values "A" and "B" give the not-in-master-data text, then " : A; B; ", with a
        ' trailing separator.
        If iErrorValues IsNot Nothing AndAlso iErrorValues.Count > 0 Then
            lMessage = SELTexts.ValueNotInMasterData & " : "
            For Each lselValue In iErrorValues
                lMessage = lMessage & lselValue.ValueLowExt & "; "
            Next lselValue
        End If

        Return lMessage
    End Function

    '****************************************************************************
    ' Summary : Generates a selectionContext for ValueHelp based on the
    '           incoming information.
    '****************************************************************************
    Friend Shared Function CopyToValueHelpContext( _
                ByVal iInfoObject As ISelInfoObject, _
                ByVal iValueSource As ISelGetMetaData, _
                Optional ByVal iAllowValueHelp As Boolean = True) As ISelContext
        Dim lContext As ISelContext

        ' Returns Nothing when either input is missing. The InfoObject must also implement
        ' ISelAttribute, because its technical name is read through that interface; otherwise
        ' CType throws an InvalidCastException.
        If iInfoObject Is Nothing OrElse iValueSource Is Nothing Then
            Return Nothing
        End If

        lContext = SELContextFactory.GetDefaultContext(SELTCaller.Test, CType(iInfoObject, ISelAttribute).TechName)

        ' Value help is always single-value, with ranges and hierarchies switched off. The
        ' remaining settings are copied from the InfoObject so the help reads data the same way
        ' the caller does.
        lContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.Single
        lContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.NoVB
        lContext.SelectionObject.HierMultiplicity = SELTMultiplicity.NoVB
        lContext.SelectionObject.AllowValueHelp = iAllowValueHelp
        lContext.SelectionObject.AllowSettings = iInfoObject.AllowSettings
        lContext.SelectionObject.AllowRestrictions = iInfoObject.AllowRestrictions
        lContext.SelectionObject.SelectionConditions = iInfoObject.SelectionConditions
        lContext.SelectionObject.ReadMode = iInfoObject.ReadMode
        lContext.SelectionObject.UserSetReadMode = iInfoObject.UserSetReadMode
        lContext.SelectionObject.InfoProviderName = iInfoObject.InfoProviderName
        lContext.SelectionObject.SessionHandle = iInfoObject.SessionHandle
        lContext.SelectionObject.UseConcatenatedValue = iInfoObject.UseConcatenatedValue
        lContext.SelectionObject.VariableEditor = iInfoObject.VariableEditor
        lContext.SelectionObject.VHParameters = iInfoObject.VHParameters

        ' Bug 1338948
        lContext.SelectionObject.AllowVariables = iInfoObject.AllowVariables

        ' Bug 1338948
        lContext.SelectionObject.VariableType = iInfoObject.VariableType

        ' The context is marked as a value selector.
        lContext.SelectorType = SELTSelectorType.Value

        ' 1607299
        lContext.SelectionObject.ShowOnlyAuthorizedValues = iInfoObject.ShowOnlyAuthorizedValues

        Return lContext
    End Function

#Region "Variable"
    Friend Shared Function FilterVariables(ByVal iVariableType As SELTVariableType, ByVal iParameterSelection As SELTParameterSelection, ByVal iAllVariables As ISelVariables, Optional ByVal iOnlyDateVariables As Boolean = False, Optional ByVal iOnlyVersionVariables As Boolean = False) As ISelVariables
        Dim lVariables As ISelVariables

        ' The result is a new collection created by the source collection, so iAllVariables is
        ' never changed. Date filtering takes precedence over version filtering. Automatic is
        ' expanded to input variables followed by processing variables.
        lVariables = iAllVariables.CreateVariables()

        If iOnlyDateVariables Then
            If iVariableType = SELTVariableType.Automatic Then
                FilterDateVarsByVariableType(SELTVariableType.Input, iParameterSelection, iAllVariables, lVariables)
                FilterDateVarsByVariableType(SELTVariableType.Processing, iParameterSelection, iAllVariables, lVariables)
            Else
                FilterDateVarsByVariableType(iVariableType, iParameterSelection, iAllVariables, lVariables)
            End If
        ElseIf iOnlyVersionVariables Then
            If iVariableType = SELTVariableType.Automatic Then
                FilterVersVarsByVariableType(SELTVariableType.Input, iParameterSelection, iAllVariables, lVariables)
                FilterVersVarsByVariableType(SELTVariableType.Processing, iParameterSelection, iAllVariables, lVariables)
            Else
                FilterVersVarsByVariableType(iVariableType, iParameterSelection, iAllVariables, lVariables)
            End If
        Else
            If iVariableType = SELTVariableType.Automatic Then
                FilterByVariableType(SELTVariableType.Input, iParameterSelection, iAllVariables, lVariables)
                FilterByVariableType(SELTVariableType.Processing, iParameterSelection, iAllVariables, lVariables)
            Else
                FilterByVariableType(iVariableType, iParameterSelection, iAllVariables, lVariables)

                '   Note 2506057, insert 0P_CALMONTH into All Variables treeview
                If iVariableType = SELTVariableType.Input AndAlso iParameterSelection = SELTParameterSelection.SVAR Then
                    FilterByVariableType(iVariableType, SELTParameterSelection.INT, iAllVariables, lVariables)
                End If

            End If
        End If
        Return lVariables
    End Function 'FilterVariables

    ' Bug 1311631
    Private Shared Sub FilterByVariableType(ByVal iVariableType As SELTVariableType, _
                   ByVal iParameterSelection As SELTParameterSelection, _
                   ByVal iAllVariables As ISelVariables, _
                   ByRef cVariables As ISelVariables)
        Dim lVariable As ISelVariable

        ' The plain filter excludes date and version variables. ALL accepts SVAR and ALL, LVAR_INT
        ' accepts INT and LVAR_INT, and EXL_MD ignores the parameter selection. Nothing adds no
        ' variables, and any other selection throws.
        Select Case iParameterSelection
            Case SELTParameterSelection.SVAR
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR AndAlso lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable

            Case SELTParameterSelection.ALL
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR OrElse lVariable.ParameterSelection = SELTParameterSelection.ALL Then
                        If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable

            Case SELTParameterSelection.INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT AndAlso lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.LVAR_INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT OrElse lVariable.ParameterSelection = SELTParameterSelection.LVAR_INT Then
                        If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable
            Case SELTParameterSelection.EXL_MD
                For Each lVariable In iAllVariables
                    If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.Nothing
                Exit Sub
            Case Else
                ' The exception message carries the numeric enum value of the unsupported
                ' selection.
                Throw (New Exception("Type of Variable not supported : " & CStr(CInt(iParameterSelection))))
        End Select
    End Sub 'FilterByVariableType

    Private Shared Sub FilterDateVarsByVariableType(ByVal iVariableType As SELTVariableType, _
                   ByVal iParameterSelection As SELTParameterSelection, _
                   ByVal iAllVariables As ISelVariables, _
                   ByRef cVariables As ISelVariables)
        Dim lVariable As ISelVariable

        ' Same matching rules as FilterByVariableType, but only date variables that are not
        ' version variables are taken.
        Select Case iParameterSelection
            Case SELTParameterSelection.SVAR
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR AndAlso lVariable.VariableType = iVariableType AndAlso lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable

            Case SELTParameterSelection.ALL
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR OrElse lVariable.ParameterSelection = SELTParameterSelection.ALL Then
                        If lVariable.VariableType = iVariableType AndAlso lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable

            Case SELTParameterSelection.INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT AndAlso lVariable.VariableType = iVariableType AndAlso lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.LVAR_INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT OrElse lVariable.ParameterSelection = SELTParameterSelection.LVAR_INT Then
                        If lVariable.VariableType = iVariableType AndAlso lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable
            Case SELTParameterSelection.EXL_MD
                For Each lVariable In iAllVariables
                    If lVariable.VariableType = iVariableType AndAlso lVariable.IsDate AndAlso Not lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.Nothing
                Exit Sub
            Case Else
                Throw (New Exception("Type of Variable not supported : " & CStr(CInt(iParameterSelection))))
        End Select
    End Sub 'FilterDateVarsByVariableType

    Private Shared Sub FilterVersVarsByVariableType(ByVal iVariableType As SELTVariableType, _
                   ByVal iParameterSelection As SELTParameterSelection, _
                   ByVal iAllVariables As ISelVariables, _
                   ByRef cVariables As ISelVariables)
        Dim lVariable As ISelVariable

        ' Same matching rules as FilterByVariableType, but only version variables that are not
        ' date variables are taken.
        Select Case iParameterSelection
            Case SELTParameterSelection.SVAR
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR AndAlso lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable

            Case SELTParameterSelection.ALL
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR OrElse lVariable.ParameterSelection = SELTParameterSelection.ALL Then
                        If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable

            Case SELTParameterSelection.INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT AndAlso lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.LVAR_INT
                For Each lVariable In iAllVariables
                    If lVariable.ParameterSelection = SELTParameterSelection.INT OrElse lVariable.ParameterSelection = SELTParameterSelection.LVAR_INT Then
                        If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso lVariable.IsVersion Then
                            cVariables.Add(lVariable)
                        End If
                    End If
                Next lVariable
            Case SELTParameterSelection.EXL_MD
                For Each lVariable In iAllVariables
                    If lVariable.VariableType = iVariableType AndAlso Not lVariable.IsDate AndAlso lVariable.IsVersion Then
                        cVariables.Add(lVariable)
                    End If
                Next lVariable
            Case SELTParameterSelection.Nothing
                Exit Sub
            Case Else
                Throw (New Exception("Type of Variable not supported : " & CStr(CInt(iParameterSelection))))
        End Select
    End Sub 'FilterVersVarsByVariableType

    ' select a variable
    Private Shared Function SelectVariableByTechName(ByVal iName As String, ByVal iVariables As ISelVariables) As ISelVariable
        Dim lVariable As ISelVariable
        ' Linear search for an exact, case-sensitive technical-name match. When nothing matches,
        ' the function returns Nothing through its default return value.
        For Each lVariable In iVariables
            If lVariable.TechName = iName Then
                Return lVariable
            End If
        Next

    End Function
    ' Check if Offset is enabled for that Variable type in Query Design
    Friend Shared Function IsVariableForOffset(ByVal lSelItem As ISelUISelectionItem, ByVal iInfoObject As ISelInfoObject) As Boolean
        Dim lResult As Boolean = False
        ' True only for variable items (single or range) when the InfoObject allows variable
        ' offsets.
        If lSelItem.SelectionType = SelUISelectionType.VariableValue OrElse lSelItem.SelectionType = SelUISelectionType.VariableRange Then
            If iInfoObject.AllowVariableOffset = True Then
                lResult = True
            End If
        End If
        Return lResult
    End Function

    ' Check if Offset is enabled for the selected Variable Type

    Friend Shared Function IsOffsetAllowedInGivenVars(ByVal lSelItem As ISelUISelectionItem, ByVal iInfoObject As ISelInfoObject, ByVal iVariables As ISelVariables) As Boolean
        Dim lVariable As ISelVariable
        Dim lResult As Boolean = False
        ' An empty or missing variable list means no offset is allowed.
        If iVariables Is Nothing OrElse iVariables.Count < 1 Then
            Return False
        End If
        If lSelItem.SelectionType = SelUISelectionType.VariableValue OrElse lSelItem.SelectionType = SelUISelectionType.VariableRange Then
            If iInfoObject.AllowVariableOffset = True AndAlso TypeOf lSelItem.Tag Is ISelFullSelectedValue Then
                'Get the low variable and check its Inputtype
                Dim lValue As ISelFullSelectedValue
                lValue = CType(lSelItem.Tag, ISelFullSelectedValue)
                ' With a fixed low part, only the high part can hold the variable, so only the
                ' high fields are searched. Otherwise the low fields are tried before the high
                ' ones. At each end internal keys come before external names: internal keys go
                ' through the collection indexer, and external names through
                ' SelectVariableByTechName.
                If lValue.LowFlag = SELTLowHighFlag.Value Then
                    If lValue.ValueHighInt IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueHighInt)
                    ElseIf lValue.ValueHighIntNC IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueHighIntNC)
                    ElseIf lValue.ValueHighExt IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueHighExt, iVariables)
                    ElseIf lValue.ValueHighExtNC IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueHighExtNC, iVariables)
                    End If
                Else
                    If lValue.ValueLowInt IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueLowInt)
                    ElseIf lValue.ValueLowIntNC IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueLowIntNC)
                    ElseIf lValue.ValueHighInt IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueHighInt)
                    ElseIf lValue.ValueHighIntNC IsNot Nothing Then
                        lVariable = iVariables(lValue.ValueHighIntNC)
                    ElseIf lValue.ValueLowExt IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueLowExt, iVariables)
                    ElseIf lValue.ValueLowExtNC IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueLowExtNC, iVariables)
                    ElseIf lValue.ValueHighExt IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueHighExt, iVariables)
                    ElseIf lValue.ValueHighExtNC IsNot Nothing Then
                        lVariable = SelectVariableByTechName(lValue.ValueHighExtNC, iVariables)
                    End If
                End If
                ' The offset is allowed only when the found variable is a single-value (SVAR) or
                ' interval (INT) variable.
                If lVariable IsNot Nothing Then
                    If lVariable.ParameterSelection = SELTParameterSelection.SVAR OrElse lVariable.ParameterSelection = SELTParameterSelection.INT Then
                        lResult = True
                    End If
                End If
            End If
        End If
        Return lResult

    End Function
#End Region

    ' Use execution mode for compounds
    '****************************************************************************
    ' Summary : Tecnical name - External format - External format NC
    ' Note    : compound character ValueLowExtNC
    '****************************************************************************
    Friend Shared Function ToTechnicalName( _
                ByVal iValue As String, _
                ByVal iValueNC As String, _
                ByVal iIsConcatenated As Boolean, _
                ByVal iIsCompound As Boolean, Optional ByVal iExecutionMode As SELTExecutionMode = SELTExecutionMode.VBOnly) As String
        ' The NC form is returned only outside VB mode, for a compound that is not concatenated.
        ' The default mode VBOnly is not VB, so callers that omit the mode get this behaviour.
        If iExecutionMode <> SELTExecutionMode.VB AndAlso iIsCompound = True AndAlso iIsConcatenated = False Then
            Return iValueNC
        End If

        Return iValue
    End Function

    '****************************************************************************
    ' Summary : Creates a busy cursor. It's just a nutshell.
    '****************************************************************************
    Friend Shared Function DisplayBusy() As System.Windows.Forms.Cursor
        ' Returns the standard WaitCursor for the caller to assign; nothing is displayed here.
        Return Cursors.WaitCursor
    End Function

    '****************************************************************************
    ' Summary : Creates a default cursor after a busy version. Nutshell.
    '****************************************************************************
    Friend Shared Function DisplayDefault() As System.Windows.Forms.Cursor
        Return Cursors.Default
    End Function

    '****************************************************************************
    ' Summary : Get the display text for a given operator type
    '****************************************************************************
    Friend Shared Function ToOperatorDisplay(
                ByVal iOperatorType As SELTOperatorType) As String
        ' EQ and every operator without a case, including BT, render as empty text. The comparison
        ' operators render as their symbols.
        Select Case iOperatorType
            Case SELTOperatorType.EQ
                Return String.Empty
            Case SELTOperatorType.GE
                Return ">="
            Case SELTOperatorType.GT
                Return ">"
            Case SELTOperatorType.LE
                Return "<="
            Case SELTOperatorType.LT
                Return "<"
            Case Else
                Return String.Empty
        End Select
    End Function
    '****************************************************************************
    ' Summary : Get the display text for a given Sign type
    '****************************************************************************
    Friend Shared Function ToSignDisplay(ByVal iSignType As SELTSignType) As String
        ' Only a negative sign is marked, with "!" placed in front of the operator by the display
        ' builders.
        Select Case iSignType
            Case SELTSignType.Negative
                Return "!"
            Case Else
                Return String.Empty
        End Select
    End Function

#Region "Retrieve Display Text for ListView Values"
    '****************************************************************************
    ' Summary : Get the display text for a given values
    '****************************************************************************
    Friend Shared Function GetDisplayText(ByRef iDisplayKey As String, ByVal iValues As ISelFullSelectedValues, ByVal iDisplayMode As SelUIDisplayMode, ByVal iSeparator As String, Optional ByVal iIsCompounded As Boolean = False, Optional ByVal iIsConcatinated As Boolean = False, Optional ByVal iExecutionMode As SELTExecutionMode = SELTExecutionMode.VBOnly, Optional ByVal sValue As String = Nothing) As String
        Dim lDisplayText As String = ""
        Dim lKey As String = ""
        Dim lSingleDisplayText As String = ""

        ' For every new Pressing of OK button in Value High, ValidateTextString will be overrided
        If iDisplayMode = SelUIDisplayMode.Key Then
            ' Only Key mode resets ValidateTextString; other modes leave earlier text in place.
            ValidateTextString = String.Empty
        End If

        ' An empty input returns an empty string and leaves iDisplayKey unchanged.
        If iValues Is Nothing OrElse iValues.Count < 1 Then
            Return String.Empty
        ElseIf iValues.Count = 1 Then
            ' A single value is formatted twice: once in the requested mode for the return value,
            ' and once in Key mode for iDisplayKey, which is overwritten. ValidateFlg is read
            ' right after the first call, so it reflects the requested-mode text.
            lSingleDisplayText = GetSingleValueDisplayText(iValues(0), iDisplayMode, iIsCompounded, iIsConcatinated, iExecutionMode, sValue)
            If ValidateFlg = False And iDisplayMode = SelUIDisplayMode.Key Then
                ValidateTextString = lSingleDisplayText
            End If
            iDisplayKey = GetSingleValueDisplayText(iValues(0), SelUIDisplayMode.Key, iIsCompounded, iIsConcatinated, iExecutionMode, sValue)
            Return lSingleDisplayText
        Else
            Dim lValue As ISelFullSelectedValue
            For Each lValue In iValues
                ' Several values are each followed by iSeparator, including the last. Example: "A"
                ' and "B" with ";" return "A;B;". iDisplayKey is appended to, not reset, so it
                ' should be empty on entry. Here the flag check follows the Key-mode call, so it
                ' reflects the key text.
                lSingleDisplayText = GetSingleValueDisplayText(lValue, iDisplayMode, iIsCompounded, iIsConcatinated, iExecutionMode, sValue)
                lKey = GetSingleValueDisplayText(lValue, SelUIDisplayMode.Key, iIsCompounded, iIsConcatinated, iExecutionMode, sValue)

                ' Concatenating displaytext/keys of all the values
                ' For every new Pressing of OK button in Value High, ValidateTextString will be overrided
                If ValidateFlg = False And iDisplayMode = SelUIDisplayMode.Key Then
                    ValidateTextString = ValidateTextString & lSingleDisplayText & iSeparator
                End If

                lDisplayText = lDisplayText & lSingleDisplayText & iSeparator
                iDisplayKey = iDisplayKey & lKey & iSeparator
            Next lValue

            Return lDisplayText
        End If
    End Function
    '****************************************************************************
    ' Summary : Get the display text for a given value
    '****************************************************************************
    Friend Shared Function GetSingleValueDisplayText(ByVal iValue As ISelFullSelectedValue, ByVal iDisplayMode As SelUIDisplayMode, Optional ByVal iIsCompounded As Boolean = False, Optional ByVal iIsConcatinated As Boolean = False, Optional ByVal iExecutionMode As SELTExecutionMode = SELTExecutionMode.VBOnly, Optional ByVal sValue As String = Nothing) As String
        Dim lOpType As SELTOperatorType = SELTOperatorType.EQ
        Dim lSign As SELTSignType = SELTSignType.Positive
        Dim lRes As String
        Dim lLowExt As String
        Dim lLowText As String
        Dim lHighText As String
        Dim lHighExt As String
        ' Cleared before the Nothing check, so even a Nothing value resets the flag.
        ValidateFlg = False
        If iValue Is Nothing Then
            Return Nothing
        End If

        lOpType = SELConvert.ToOperatorType(iValue.ValueOperator)
        lSign = SELConvert.ToSignType(iValue.ValueSign)
        Select Case lOpType
            Case SELTOperatorType.BT, SELTOperatorType.NB

                ' Outside VB mode, compound non-concatenated values use their NC external forms
                ' for both ends.
                If iExecutionMode <> SELTExecutionMode.VB Then
                    If iIsCompounded = True AndAlso iIsConcatinated = False Then
                        lLowExt = iValue.ValueLowExtNC
                        lHighExt = iValue.ValueHighExtNC
                    Else
                        lLowExt = iValue.ValueLowExt
                        lHighExt = iValue.ValueHighExt
                    End If
                Else
                    lLowExt = iValue.ValueLowExt
                    lHighExt = iValue.ValueHighExt
                End If

                If iExecutionMode <> SELTExecutionMode.VB Then
                    ' Outside VB mode, an end containing a dash and no "{" is wrapped in braces,
                    ' so the dash inside the value is not mistaken for the range separator. The
                    ' high end may be Nothing and is checked first.
                    If (lLowExt.Contains(chyphen) = True Or lLowExt.Contains(chyphenx) = True) AndAlso lLowExt.Contains("{") = False Then
                        lLowExt = "{" & lLowExt & "}"
                    End If
                    If lHighExt IsNot Nothing Then
                        If (lHighExt.Contains(chyphen) = True Or lHighExt.Contains(chyphenx) = True) AndAlso lHighExt.Contains("{") = False Then
                            lHighExt = "{" & lHighExt & "}"
                        End If
                    End If

                End If
                lLowText = iValue.ValueLowText
                ' Missing texts fall back to the quoted key of the same end.
                If lLowText Is Nothing OrElse Len(lLowText) < 1 Then
                    lLowText = "'" & lLowExt & "'"
                End If

                lHighText = iValue.ValueHighText
                If lHighText Is Nothing OrElse Len(lHighText) < 1 Then
                    lHighText = "'" & lHighExt & "'"
                End If

                ' Keys are joined with the hyphen and texts with the typographic dash, then the
                ' operator symbol and sign are put in front. Example: negative BT, low "1000" and
                ' high "2000", no texts, gives the key "!1000-2000" and the text "!'1000'–'2000'".
                lLowExt = lLowExt & chyphen & lHighExt
                lLowText = lLowText & chyphenx & lHighText

                lLowText = ToOperatorDisplay(lOpType) & lLowText
                lLowExt = ToOperatorDisplay(lOpType) & lLowExt

                lLowText = ToSignDisplay(lSign) & lLowText
                lLowExt = ToSignDisplay(lSign) & lLowExt

                ' SelUIGlobal.DisplayText combines key and text for the requested mode; the last
                ' argument asks it to keep the strings as formatted here.
                lRes = SelUIGlobal.DisplayText(lLowExt, lLowText, iDisplayMode, True)

                Return lRes

            Case Else

                'To form "!" sign + ">"Operator + Value
                lLowText = iValue.ValueLowText
                ' Bug 1365064
                ' First get the Masterdata value in the corresponding format
                If iExecutionMode <> SELTExecutionMode.VB Then
                    ' Outside VB mode the NC form of a compound non-concatenated value is used
                    ' only for values whose hierarchy name is "!FLATLIST"; every other value keeps
                    ' its normal external key.
                    If iIsCompounded = True AndAlso iIsConcatinated = False Then
                        'If iValue is from Hierarchy
                        If iValue.HierName IsNot Nothing AndAlso iValue.HierName.Equals("!FLATLIST") Then
                            lLowExt = iValue.ValueLowExtNC
                        Else
                            lLowExt = iValue.ValueLowExt
                        End If
                    Else
                        lLowExt = iValue.ValueLowExt
                    End If
                Else
                    lLowExt = iValue.ValueLowExt
                End If


                ' A missing text becomes the quoted key form chosen by the same flat-list rule.
                If lLowText Is Nothing OrElse Len(lLowText) < 1 Then
                    ' Bug 1365064
                    If iExecutionMode <> SELTExecutionMode.VB Then
                        If iIsCompounded = True AndAlso iIsConcatinated = False Then
                            'if iValue is from hierarchy, include it in quotes as a string and don't make it compound
                            If iValue.HierName IsNot Nothing AndAlso iValue.HierName.Equals("!FLATLIST") Then
                                lLowText = "'" & iValue.ValueLowExtNC & "'"
                            Else
                                lLowText = "'" & iValue.ValueLowExt & "'"
                            End If
                        Else
                            lLowText = "'" & iValue.ValueLowExt & "'"
                        End If
                    Else
                        lLowText = "'" & iValue.ValueLowExt & "'"
                    End If
                End If

                ' The same operator and sign prefixes as in the range branch, so a negative GE
                ' value with key "10" becomes "!>=10".
                lLowText = ToOperatorDisplay(lOpType) & lLowText
                lLowExt = ToOperatorDisplay(lOpType) & lLowExt

                lLowText = ToSignDisplay(lSign) & lLowText
                lLowExt = ToSignDisplay(lSign) & lLowExt

                ' Second, we pass the strings to the BICS code and leave the formatting as it is by passing "True"
                lRes = SelUIGlobal.DisplayText(lLowExt, lLowText, iDisplayMode, True)
                ' A dash in a single value's result marks it for ValidateFlg, which keeps
                ' GetDisplayText from recording the text in ValidateTextString.
                If lRes.Contains(chyphen) = True Or lRes.Contains(chyphenx) = True Then
                    ValidateFlg = True
                End If
                ' In ValueHigh Popup, the values are enclosed inside '{}' Braces and the strings which has '-' sign
                ' inside it should be considered as a single string and not like a Interval DD-DB

                If Not iExecutionMode = SELTExecutionMode.VB AndAlso (lLowExt.Contains(chyphen) = True Or lLowExt.Contains(chyphenx) = True) AndAlso lLowExt.Contains("{") = False Then
                    If lLowExt(0) = "!"c Then
                        lLowExt = lLowExt.Remove(0, 1)
                        lLowExt = "!{" & lLowExt & "}"
                    Else
                        lLowExt = "{" & lLowExt & "}"
                    End If
                End If

                ' In every execution mode, a result that contains a dash but no "{" is wrapped in
                ' braces, keeping a leading "!" outside. Example: "AB-1" becomes "{AB-1}" and
                ' "!AB-1" becomes "!{AB-1}".
                If (lRes.Contains(chyphen) Or lRes.Contains(chyphenx)) AndAlso lRes.Contains("{") = False Then
                    If lRes(0) = "!"c Then
                        lRes = lRes.Remove(0, 1)
                        lRes = "!{" & lRes & "}"
                    Else
                        lRes = "{" & lRes & "}"
                    End If
                End If
                'Third, return the resulting display key/text
                Return lRes
        End Select
    End Function
#End Region

    '****************************************************************************
    ' Summary : Convert the selections back from the list objects
    '****************************************************************************
    Friend Shared Function ConvertSelections( _
                ByVal iUISelection As SelUISelection) As ISelFullSelectedValues
        Dim lSelItem As SelUISelectionItem
        Dim lFullSelectedValues As ISelFullSelectedValues

        ' Returns Nothing for a Nothing selection; otherwise one entry per item, in the
        ' selection's order.
        If iUISelection Is Nothing Then
            Return Nothing
        End If

        lFullSelectedValues = New SelSelectedValues("dummy")

        For Each lSelItem In iUISelection
            lFullSelectedValues.Add(ConvertSelectionItem(lSelItem))
        Next lSelItem

        Return lFullSelectedValues
    End Function

    '****************************************************************************
    ' Summary : Convert the selectionItem into the original object
    '****************************************************************************
    Friend Shared Function ConvertSelectionItem(
                ByVal iUISelItem As SelUISelectionItem) As ISelFullSelectedValue
        If iUISelItem Is Nothing Then
            Return Nothing
        End If

        ' Returns the item's Tag as the original value. A Tag of another type, such as the Date or
        ' personal value set by the other ToSelectionItem overloads, makes CType throw an
        ' InvalidCastException.
        Return CType(iUISelItem.Tag, ISelFullSelectedValue)
    End Function


    '****************************************************************************
    ' Summary : Convert the selections into objects for the listview
    '****************************************************************************
    Friend Shared Function ConvertSelections( _
                ByVal iSelValues As ISelFullSelectedValues, ByVal iInfoObject As ISelInfoObject) As SelUISelection
        Dim lsel As SelUISelection
        Dim lSelValue As ISelFullSelectedValue

        If iSelValues Is Nothing Then
            Return Nothing
        End If

        ' Every value maps to one item, in order. A Nothing entry becomes a Nothing item, because
        ' ConvertSelectionItem returns Nothing for it.
        lsel = New SelUISelection
        For Each lSelValue In iSelValues
            lsel.Add(ConvertSelectionItem(lSelValue, iInfoObject))
        Next lSelValue
        Return lsel
    End Function

    '****************************************************************************
    ' Summary : Convert a selectionitem into a Seluiselectionitem
    '****************************************************************************
    Friend Shared Function ConvertSelectionItem(
                ByVal iSelValue As ISelFullSelectedValue, ByVal iInfoObject As ISelInfoObject) As SelUISelectionItem
        If iSelValue Is Nothing Then
            Return Nothing
        End If

        ' The InfoObject supplies the concatenated and compound flags in the order ToSelectionItem
        ' expects, and it must not be Nothing.
        Return ToSelectionItem(iSelValue, _
                iInfoObject.UseConcatenatedValue, _
                iInfoObject.IsCompoundCharacteristic)
    End Function

#Region "Culture"
    '****************************************************************************
    ' Summary : Culture with the date mask of the connection
    '****************************************************************************
    Friend Shared Function getCultureInfo(ByVal iContext As ISelContext) As System.Globalization.CultureInfo


        ' CurrentCulture may be read-only, and Clone returns a writable copy, so the date pattern
        ' can be changed without touching the thread's culture.
        Dim lCultureInfo As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone, System.Globalization.CultureInfo)
        ' In every mode except BW, the short date pattern is replaced by the connection's date
        ' mask, so dates formatted with "d" follow the connection.
        If Not iContext.ExecutionMode = SELTExecutionMode.BW Then
            Dim loDateFormat As String = Communication.CommunicationFactory.SAPConnection.DateMask
            'Shell aus der System.Globalization.CultureInfo Instanz löst sich beim Entladen   
            'Um den fehler zu vermeiden, das Datum wohl korrekt formatiert angezeigt wird, diese anpassung      
            lCultureInfo.DateTimeFormat.ShortDatePattern = loDateFormat
        End If

        Return lCultureInfo
    End Function
#End Region

#Region "working with the registry"

    Public Shared Function CheckServerFlag(ByVal iFlag As String, Optional ByVal iTargetValue As String = "X", Optional ByVal iDefault As Boolean = True) As Boolean
        Dim lRegValue As String = Nothing

        ' A registry entry takes precedence: it counts as set when it reads "X" or "TRUE" in any
        ' case, and iTargetValue is not consulted on this path.
        lRegValue = GetRegistryValue(iFlag)

        If lRegValue IsNot Nothing Then
            Return CheckRegistryValue(lRegValue, "X")
        End If


        ' With neither a registry entry nor a connection, the caller's default is returned, which
        ' is True unless given.
        If Communication.CommunicationFactory.SAPConnection Is Nothing Then
            Return iDefault
        End If

        Dim lValue As String = Communication.CommunicationFactory.SAPConnection.CustomPropertyGet(iFlag)

        ' Otherwise the connection's custom property must equal iTargetValue exactly
        ' (case-sensitive); a missing property gives False.
        Return iTargetValue.Equals(lValue)
    End Function

    Public Shared Function GetRegistryValue(ByVal iFlag As String) As String
        Dim lReturnValue As String = Nothing
        Try
            ' Opens a fixed per-user key read-only and returns the named value as a string, or
            ' Nothing when the key or value does not exist.
            Dim lMainKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\Analyzer", False)

            If lMainKey IsNot Nothing AndAlso lMainKey.GetValue(iFlag) IsNot Nothing Then
                lReturnValue = lMainKey.GetValue(iFlag).ToString()
            End If
            If lMainKey IsNot Nothing Then lMainKey.Close()

        Catch lSecEx As Security.SecurityException
            ' Security, access and any other failure are written to the trace and swallowed, so
            ' the caller sees Nothing and falls back to its next source.
            System.Diagnostics.Trace.WriteLine("BExUtil.GetRegistryValue: System.Security.SecurityException" + lSecEx.Message)
        Catch lUnAuthEx As UnauthorizedAccessException
            System.Diagnostics.Trace.WriteLine("BExUtil.GetRegistryValue: System.UnauthorizedAccessException" + lUnAuthEx.Message)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("BExUtil.GetRegistryValue: Exception " + ex.Message)
        End Try

        Return lReturnValue
    End Function

    Public Shared Function CheckRegistryValue(ByVal iValue As String, Optional ByVal iTargetValue As String = "X") As Boolean

        If iValue Is Nothing Then
            Return False
        End If

        ' Accepts "X" or "TRUE" in any case; anything else, including Nothing, is False. The
        ' optional target argument is not used in this comparison.
        If (iValue.ToUpper().Equals("X") = True) Or (iValue.ToUpper().Equals("TRUE") = True) Then
            Return True
        End If

        Return False
    End Function

#End Region


#Region "Active Flags"
    ' Feature 871,Set Filter from Front end Switch
    Public Shared ReadOnly Property IsActiveANA_DFT_SEL_SCR_SV() As Boolean
        Get
            ' Re-evaluated on every read, so a registry or connection change takes effect on the
            ' next access. With neither available, the flag is True.
            Return CheckServerFlag(cANA_DFT_SEL_SCR_SV)
        End Get
    End Property
#End Region


End Class
