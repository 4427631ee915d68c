''' <summary>
''' SELConvert: the conversions the tools run on what the user picks or types.
''' </summary>
Public Class SELConvertTests

    ''' <summary>
    ''' Each call builds a new characteristic, so no test sees another's changes. The conversions
    ''' are expected to copy its name "0COUNTRY" into InfoObjectName, or into NodeIObjName for a
    ''' node.
    ''' </summary>
    Private Shared Function NewCharacteristic() As SelInfoObject
        Return New SelInfoObject("0COUNTRY")
    End Function

    Private Shared Function NewHierarchy() As SelHierarchy
        Dim lHierarchy As New SelHierarchy("REGIONS", "001")
        lHierarchy.DisplayText = "Regions"
        ' DateTo holds the internal form and DateToExt the external one. The value-help test
        ' expects HierDateTo to take "20241231", the internal form.
        lHierarchy.DateTo = "20241231"
        lHierarchy.DateToExt = "31.12.2024"
        Return lHierarchy
    End Function

    <Fact>
    Public Sub ValueFromValueHelpInHierarchyIsALeafOfIt()
        Dim lValue As New SelSelectionValue("DE", "DE")
        lValue.DisplayText = "Germany"

        ' A plain value picked inside a hierarchy is expected to become one included EQ value. Its
        ' key goes to ValueLowExt, its DisplayText to ValueLowText, and the hierarchy's name,
        ' version and DateTo to the Hier fields. NodeIObjName stays Nothing because no node was
        ' picked.
        Dim lSelected As ISelFullSelectedValue = SELConvert.ToSelectedValue(lValue, NewHierarchy(), NewCharacteristic())

        Assert.Equal(SELTLowHighFlag.Value, lSelected.LowFlag)
        Assert.Equal("DE", lSelected.ValueLowExt)
        Assert.Equal("Germany", lSelected.ValueLowText)
        Assert.Equal("EQ", lSelected.ValueOperator)
        Assert.Equal("I", lSelected.ValueSign)
        Assert.Equal("0COUNTRY", lSelected.InfoObjectName)
        Assert.Equal(SELTLowHighFlag.Value, lSelected.HierNameFlag)
        Assert.Equal("REGIONS", lSelected.HierName)
        Assert.Equal("001", lSelected.HierVersion)
        Assert.Equal("20241231", lSelected.HierDateTo)
        Assert.Null(lSelected.NodeIObjName)
    End Sub

    <Fact>
    Public Sub ValueFromFlatListHasNoHierarchy()
        ' The cast types Nothing as a hierarchy, so the call binds to the same three-argument
        ' overload as the value-help test.
        Dim lSelected As ISelFullSelectedValue = SELConvert.ToSelectedValue(New SelSelectionValue("FR", "FR"), CType(Nothing, ISelHierarchy), NewCharacteristic())

        ' Without a hierarchy the flag stays at the enum member named Nothing, and HierName stays
        ' Nothing.
        Assert.Equal(SELTLowHighFlag.Nothing, lSelected.HierNameFlag)
        Assert.Null(lSelected.HierName)
    End Sub

    <Fact>
    Public Sub NodeWithChildrenSelectsItsSubtreeAndCarriesItsNodeKey()
        ' The second argument is the node id expected back in Tag. With HasChildren set, the
        ' conversion treats the entry as a node, so NodeIObjName gets the characteristic's name
        ' where the leaf test expects Nothing.
        Dim lNode As New SelHierNodeValue("EUROPE", "0000000007", "0000000001")
        lNode.HasChildren = True
        lNode.DisplayText = "Europe"

        Dim lSelected As ISelFullSelectedValue = SELConvert.ToSelectedValue(lNode, NewHierarchy(), NewCharacteristic())

        ' The hierarchy search reads the start node's id from Tag.
        Assert.Equal("0000000007", CType(lSelected.Tag, String))
        Assert.Equal("0COUNTRY", lSelected.NodeIObjName)
        Assert.Equal("EUROPE", lSelected.ValueLowExt)
        Assert.Equal("Europe", lSelected.ValueLowText)
        Assert.Equal("REGIONS", lSelected.HierName)
    End Sub

    <Fact>
    Public Sub VariableInAVariableHierarchyKeepsBothVariables()
        Dim lVariable As New SelVariable("U1", "ZCOUNTRY_VAR")
        lVariable.DisplayText = "Country (input)"
        ' The hierarchy arrives as a selected value flagged as a variable. The conversion is
        ' expected to copy that flag and name, so both the value and the hierarchy stay variables.
        Dim lHierValue As New SelSelectedValue
        lHierValue.HierNameFlag = SELTLowHighFlag.SELTLowHighFlagVariable
        lHierValue.HierName = "ZHIER_VAR"

        ' Operator and sign are passed as enums and expected back as the codes EQ and I.
        Dim lSelected As ISelFullSelectedValue = SELConvert.ToSelectedValue(lVariable, lHierValue, NewCharacteristic(), SELTOperatorType.SELTOperatorTypeEqual, SELTSignType.SELTSignTypeInclude)

        Assert.Equal(SELTLowHighFlag.Variable, lSelected.LowFlag)
        ' Offsets look the variable up by ValueLowInt.
        Assert.Equal("ZCOUNTRY_VAR", lSelected.ValueLowInt)
        Assert.Equal("Country (input)", lSelected.ValueLowText)
        ' This test requires SELTLowHighFlagVariable, set above, and Variable, asserted here, to
        ' have one value.
        Assert.Equal(SELTLowHighFlag.Variable, lSelected.HierNameFlag)
        Assert.Equal("ZHIER_VAR", lSelected.HierName)
        Assert.Equal("EQ", lSelected.ValueOperator)
        Assert.Equal("I", lSelected.ValueSign)
    End Sub

    <Fact>
    Public Sub LowAndHighBecomeOneRange()
        Dim lLow As New SelSelectedValue
        lLow.LowFlag = SELTLowHighFlag.Value
        lLow.ValueLowInt = "0100"
        lLow.ValueLowExt = "100"
        lLow.ValueLowText = "Hundred"
        Dim lHigh As New SelSelectedValue
        lHigh.LowFlag = SELTLowHighFlag.Variable
        lHigh.ValueLowInt = "ZMAX"
        lHigh.ValueLowExt = "ZMAX"
        lHigh.ShiftLow = "2"

        ' The high side is given in the second value's Low fields. The range takes that value's
        ' LowFlag, ValueLowExt and ShiftLow as HighFlag, ValueHighExt and ShiftHigh, while the
        ' first value's Low fields stay on the Low side.
        Dim lRange As ISelFullSelectedValue = SELConvert.ToSelectedValue(lLow, lHigh, SELTOperatorType.SELCOperatorTypeBetween, SELTSignType.SELCSignTypeInclude)

        Assert.Equal("BT", lRange.ValueOperator)
        Assert.Equal("I", lRange.ValueSign)
        Assert.Equal(SELTLowHighFlag.Value, lRange.LowFlag)
        Assert.Equal("0100", lRange.ValueLowInt)
        Assert.Equal("Hundred", lRange.ValueLowText)
        Assert.Equal(SELTLowHighFlag.Variable, lRange.HighFlag)
        Assert.Equal("ZMAX", lRange.ValueHighExt)
        Assert.Equal("2", lRange.ShiftHigh)
    End Sub

    <Fact>
    Public Sub LowWithoutHighHasNoHighValue()
        Dim lLow As New SelSelectedValue
        lLow.LowFlag = SELTLowHighFlag.Value
        lLow.ValueLowExt = "100"

        ' Nothing as the high side gives a single GE value, with HighFlag left at Nothing and no
        ' ValueHighExt.
        Dim lValue As ISelFullSelectedValue = SELConvert.ToSelectedValue(lLow, Nothing, SELTOperatorType.SELCOperatorTypeGreaterVK, SELTSignType.SELCSignTypeInclude)

        Assert.Equal("GE", lValue.ValueOperator)
        Assert.Equal(SELTLowHighFlag.Nothing, lValue.HighFlag)
        Assert.Null(lValue.ValueHighExt)
    End Sub

    <Fact>
    Public Sub PersonalValueConvertsBackToTheSameSelection()
        Dim lRange As New SelSelectedValue
        lRange.ValueOperator = "BT"
        lRange.ValueSign = "E"
        lRange.LowFlag = SELTLowHighFlag.Value
        lRange.HighFlag = SELTLowHighFlag.Value
        lRange.ValueLowExt = "A"
        lRange.ValueHighExt = "C"
        lRange.ValueHighText = "Charlie"

        ' Worked through: TechName joins the two external values as "A - C". DisplayText shows the
        ' low side as 'A' because it has no text, and the high side as its text, Charlie. BT and E
        ' become the enum values BT and Negative. The key is the one ToSelectedValueKey gives the
        ' original range.
        Dim lPersonal As ISelPersonalValue = SELConvert.ToPersonalValue(lRange, False)

        Assert.Equal(SELConvert.ToSelectedValueKey(lRange), lPersonal.Key)
        Assert.Equal("A - C", lPersonal.TechName)
        Assert.Equal("'A' - Charlie", lPersonal.DisplayText)
        Assert.Equal(SELTOperatorType.BT, lPersonal.Operator)
        Assert.Equal(SELTSignType.Negative, lPersonal.Sign)
        Assert.Equal(SELTPersValFlag.Value, lPersonal.HighFlag)

        ' The way back is expected to give a new object with the same key, keeping the high text
        ' and setting IsNonConcatenatedMode.
        Dim lBack As ISelFullSelectedValue = SELConvert.ToSelectedValue(lPersonal, NewCharacteristic(), Nothing, True, False)

        Assert.Equal(lPersonal.Key, SELConvert.ToSelectedValueKey(lBack))
        Assert.Equal("Charlie", lBack.ValueHighText)
        Assert.True(lBack.IsNonConcatenatedMode)
        Assert.NotSame(lRange, lBack)
    End Sub

    <Fact>
    Public Sub ValueSetIsNoSingleSelection()
        Dim lSet As New SelPersonalValue("SET1")
        lSet.LowFlag = SELTPersValFlag.ValueSet

        ' A personal value flagged as a value set converts to Nothing, so callers must check the
        ' result before using it.
        Assert.Null(SELConvert.ToSelectedValue(lSet, NewCharacteristic(), Nothing, False, False))
    End Sub

    <Fact>
    Public Sub TypedTextGivesValuesRangesAndKeepsABadEntryUnparsed()
        ' Traced entry by entry: " A " is trimmed to an EQ value A. "!{B-1}" is excluded, and the
        ' braces keep its hyphen inside one value. ">=10" gives GE 10, "1-5" gives BT from 1 to 5,
        ' and "*X*" gives CP. "5-" matches no form, so it is kept as typed with an unknown LowFlag
        ' but still carries the characteristic. The empty piece after the last ";" adds nothing,
        ' which leaves 6 values.
        Dim lValues As ISelFullSelectedValues = SELConvert.ToSelectedValues(" A ; !{B-1};>=10;1-5;*X*;5-;", NewCharacteristic(), ";", False, False)

        Assert.Equal(6, lValues.Count)
        Assert.Equal("A", lValues(0).ValueLowExt)
        Assert.Equal("EQ", lValues(0).ValueOperator)
        Assert.Equal("B-1", lValues(1).ValueLowExt)
        Assert.Equal("E", lValues(1).ValueSign)
        Assert.Equal("GE", lValues(2).ValueOperator)
        Assert.Equal("10", lValues(2).ValueLowExt)
        Assert.Equal("BT", lValues(3).ValueOperator)
        Assert.Equal("1", lValues(3).ValueLowExt)
        Assert.Equal("5", lValues(3).ValueHighExt)
        Assert.Equal(SELTLowHighFlag.Value, lValues(3).HighFlag)
        Assert.Equal("CP", lValues(4).ValueOperator)
        Assert.Equal(SELTLowHighFlag.SELCLowHighUnknown, lValues(5).LowFlag)
        Assert.Equal("5-", lValues(5).ValueLowExt)
        Assert.Equal("0COUNTRY", lValues(5).InfoObjectName)
    End Sub

    <Fact>
    Public Sub TypedTextWithoutRangesKeepsTheHyphenInTheValue()
        ' With the fourth argument True, no hyphen splits a range, so "1-5" stays one EQ value.
        Dim lValues As ISelFullSelectedValues = SELConvert.ToSelectedValues("1-5", NewCharacteristic(), ";", True, False)

        Assert.Equal(1, lValues.Count)
        Assert.Equal("1-5", lValues(0).ValueLowExt)
        Assert.Equal("EQ", lValues(0).ValueOperator)
    End Sub

    <Fact>
    Public Sub TypedTextForOneValueReadsOnlyTheFirst()
        ' With the fifth argument True, only the first entry is read and "B" is dropped.
        Dim lValues As ISelFullSelectedValues = SELConvert.ToSelectedValues("A;B", NewCharacteristic(), ";", False, True)

        Assert.Equal(1, lValues.Count)
        Assert.Equal("A", lValues(0).ValueLowExt)
    End Sub

    <Fact>
    Public Sub OperatorAndSignCodesFollowEveryNameOfTheirMeaning()
        ' The operator and sign enums carry several names per meaning, and each name must map to
        ' the same code. Parsing is expected to ignore case ("bt") and to treat Nothing as EQ.
        Assert.Equal("GE", SELConvert.ToAbap(SELTOperatorType.SELCOperatorTypeGreaterVK))
        Assert.Equal("CP", SELConvert.ToAbap(SELTOperatorType.stoContainsPattern))
        Assert.Equal(SELTOperatorType.OPERATOR_OPERATOR_TYPE_BETWEEN, SELConvert.ToOperatorType("bt"))
        Assert.Equal(SELTOperatorType.EQ, SELConvert.ToOperatorType(Nothing))
        Assert.Equal("I", SELConvert.ToAbap(SELTSignType.I))
        Assert.Equal(SELTSignType.Excluding, SELConvert.ToSignType("E"))
        ' An operator name that has no code is expected to throw ArgumentException rather than
        ' return a string.
        Assert.Throws(Of ArgumentException)(Function() SELConvert.ToAbap(SELTOperatorType.OPERATOR_OPERATOR_TYPE_SIGN))
    End Sub

End Class

''' <summary>
''' The selected value collection, as the multiple drop-down fills it.
''' </summary>
Public Class ValueCollectionTests

    <Fact>
    Public Sub MultipleDropDownReturnsTheCheckedValues()
        Dim lDropDown As New SelMultipleDropDown
        ' The display values come from typed text, giving three entries in the order A, B, C.
        lDropDown.DisplayValues = SELConvert.ToSelectedValues("A;B;C", New SelInfoObject("0COUNTRY"), ";", False, False)

        ' The user checks the first and the last entry.
        Dim lList As CheckedListBox = CType(lDropDown.Controls("chlListBox"), CheckedListBox)
        lList.SetItemChecked(0, True)
        lList.SetItemChecked(2, True)
        ' Selections is expected to return only the checked entries, in list order.
        Dim lChosen As ISelFullSelectedValues = lDropDown.Selections

        Assert.Equal(3, lList.Items.Count)
        Assert.Equal(2, lChosen.Count)
        Assert.Equal("A", lChosen(0).ValueLowExt)
        Assert.Equal("C", lChosen(1).ValueLowExt)
        lDropDown.Dispose()
    End Sub

End Class
