''' <summary>
''' SelGetMetaData over the backend stand-in, called as the dialog and its tools call it. The
''' user's personal file goes to a temporary folder.
''' </summary>
Public Class ValueSourceTests
    Inherits PersonalDataTests


    ''' <summary>A context on the sample characteristic, loaded as SelUIDialog loads a new one.</summary>
    Private Shared Function DialogContext() As ISelContext
        ' Every multiplicity and the favourites and history flags are set on the selection object
        ' before SelectorContext is assigned, so whatever the dialog does with the context on
        ' assignment already sees them. Only the context is returned and the dialog object is
        ' dropped.
        Dim lContext As ISelContext = SELContextFactory.GetDefaultContext(SELTCaller.BExDialog, "0COUNTRY")
        Dim lDialog As New SelUIDialog
        lContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.Multiple
        lContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.Multiple
        lContext.SelectionObject.HierMultiplicity = SELTMultiplicity.Multiple
        lContext.SelectionObject.AllowFavourites = True
        lContext.SelectionObject.AllowHistory = True
        lDialog.SelectorContext = lContext
        Return lContext
    End Function

    ''' <summary>The values as the single values tool reads them (GetValues).</summary>
    Private Shared Function ValueKeys(ByVal iContext As ISelContext) As String()
        With iContext.SelectionObject
            ' LoadValues gets the selection object together with that object's own conditions and
            ' attributes, so any condition a test has added to SelectionConditions filters what is
            ' read. The result is read back from ValueSource.Values only after the load.
            iContext.ValueSource.LoadValues(iContext.SelectionObject, .SelectionConditions, .Attributes, True)
        End With
        Return Keys(iContext.ValueSource.Values)
    End Function

    ''' <summary>
    ''' Collects TechName in index order, so Assert.Equal also checks the order the source
    ''' delivered. An empty collection gives an empty array.
    ''' </summary>
    Private Shared Function Keys(ByVal iValues As ISelSelectionValues) As String()
        Dim lKeys As New List(Of String)
        For lIndex As Integer = 0 To iValues.Count - 1
            lKeys.Add(iValues(lIndex).TechName)
        Next
        Return lKeys.ToArray()
    End Function

    ''' <summary>
    ''' iHigh defaults to Nothing for single-bound operators such as GE, and the sign defaults to
    ''' Including. Only a test that passes SELTSignType.Excluding builds an excluding condition.
    ''' </summary>
    Private Shared Function Condition(ByVal iObjName As String, ByVal iFormat As SELTPresFormat, ByVal iOperator As SELTOperatorType, ByVal iLow As String, Optional ByVal iHigh As String = Nothing, Optional ByVal iSign As SELTSignType = SELTSignType.Including) As SelHierSelectionCondition
        Dim lCondition As New SelHierSelectionCondition
        lCondition.ObjName = iObjName
        lCondition.PresentationFormat = iFormat
        lCondition.Operator = iOperator
        lCondition.LowValue = iLow
        lCondition.HighValue = iHigh
        lCondition.Sign = iSign
        Return lCondition
    End Function

    ''' <summary>
    ''' Returns the first hierarchy whose tech name is REGIONS and whose version is 000, or Nothing
    ''' if there is none. Callers pass the result straight on without checking it.
    ''' </summary>
    Private Shared Function Regions(ByVal iContext As ISelContext) As ISelHierarchy
        For Each lHierarchy As ISelHierarchy In iContext.SelectionObject.Hierarchies
            If lHierarchy.TechName = "REGIONS" AndAlso lHierarchy.Version = "000" Then Return lHierarchy
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The text goes through ValidateInputString as direct input would, and only the valid values
    ''' become selection items. Unknown keys are dropped without notice, so a misspelt key just
    ''' gives a shorter selection.
    ''' </summary>
    Private Shared Function Selection(ByVal iContext As ISelContext, ByVal iText As String) As SelUISelection
        Dim lValid As ISelFullSelectedValues = Nothing
        Dim lInvalid As ISelFullSelectedValues = Nothing
        Dim lSelection As New SelUISelection
        iContext.ValueSource.ValidateInputString(iText, iContext.SelectionObject, Nothing, lValid, lInvalid, "")
        For Each lValue As ISelFullSelectedValue In lValid
            lSelection.Add(SelUIUtil.ToSelectionItem(lValue, False, False))
        Next
        Return lSelection
    End Function

#Region "Rules"
    <Fact>
    Public Sub ConditionsOnOneFieldAddUpAndFieldsMustAllHold()
        Dim lContext As ISelContext = DialogContext()
        Dim lConditions As ISelSelectionConditions = lContext.SelectionObject.SelectionConditions
        ' The including BT AT–CH and GE SE ranges add up, but the excluding LT AU removes AT,
        ' since AT sorts before AU. The 0CONTINENT NE SA condition must hold as well, so a country
        ' from the first range can still drop out, as the expected list shows.
        lConditions.Add(Condition("0COUNTRY", SELTPresFormat.SELTPresFormatKey, SELTOperatorType.BT, "AT", "CH"))
        lConditions.Add(Condition("0COUNTRY", SELTPresFormat.SELTPresFormatKey, SELTOperatorType.GE, "SE"))
        lConditions.Add(Condition("0COUNTRY", SELTPresFormat.SELTPresFormatKey, SELTOperatorType.LT, "AU", Nothing, SELTSignType.Excluding))
        lConditions.Add(Condition("0CONTINENT", SELTPresFormat.SELTPresFormatKey, SELTOperatorType.NE, "SA"))

        Assert.Equal(New String() {"AU", "BE", "CA", "CH", "SE", "SG", "US", "ZA"}, ValueKeys(lContext))
    End Sub

    <Fact>
    Public Sub ReadsValuesUpToTheMaximum()
        Dim lContext As ISelContext = DialogContext()
        ' With MaxRows at 3, the expected keys are the first three in key order, so the cap cuts
        ' the sorted read rather than taking any three rows.
        lContext.SelectionObject.MaxRows = 3

        Assert.Equal(New String() {"AR", "AT", "AU"}, ValueKeys(lContext))
    End Sub

    <Fact>
    Public Sub ValidationReadsBothBoundsOfARange()
        Dim lContext As ISelContext = DialogContext()
        Dim lValid As ISelFullSelectedValues = Nothing

        ' As the asserts show, the leading "!" turns into sign E and the dash between two keys
        ' into operator BT. The high bound is looked up as well, which is why its text is filled.
        ' The invalid list is passed as Nothing because only the valid value is checked.
        lContext.ValueSource.ValidateInputString("!AT-CH", lContext.SelectionObject, Nothing, lValid, Nothing, "")

        Assert.Equal("BT", lValid(0).ValueOperator)
        Assert.Equal("E", lValid(0).ValueSign)
        Assert.Equal("Switzerland", lValid(0).ValueHighText)
    End Sub

    <Fact>
    Public Sub SearchesAHierarchyBelowANodeDownToALevel()
        Dim lContext As ISelContext = DialogContext()
        Dim lSource As ISelGetMetaData = lContext.ValueSource
        ' LoadHierNodes has to run first, because HierNodeValues is only filled by it; the node at
        ' index 1 becomes the parent the search stays below.
        lSource.LoadHierNodes(lContext.SelectionObject, Regions(lContext), Nothing, False, True)
        Dim lCondition As SelHierSelectionCondition = Condition("0COUNTRY", SELTPresFormat.SELTPresFormatExt, SELTOperatorType.CP, "*n*")
        lCondition.ParentNodeId = lSource.HierNodeValues(1).NodeKey
        lCondition.MaxSearchLevel = 1
        ' The search uses its own condition list, so the context's SelectionConditions stay
        ' unchanged between the two searches.
        Dim lConditions As New SelHierSelectionConditions("")
        lConditions.Add(lCondition)

        lSource.LoadHierSearchResults(lContext.SelectionObject, lConditions, lContext.SelectionObject.Attributes, Regions(lContext))
        Assert.Equal(New String() {"AM_NORTH"}, Keys(lSource.HierSearchResults))
        Assert.False(lSource.HierSearchResults(0).IsLeafNode)

        ' With MaxSearchLevel 1, only the non-leaf AM_NORTH matches. With 0, the leaves CA, US and
        ' AR join it, so, as the expected keys show, 0 does not limit the depth.
        lCondition.MaxSearchLevel = 0
        lSource.LoadHierSearchResults(lContext.SelectionObject, lConditions, lContext.SelectionObject.Attributes, Regions(lContext))
        Assert.Equal(New String() {"AM_NORTH", "CA", "US", "AR"}, Keys(lSource.HierSearchResults))
    End Sub

    <Fact>
    Public Sub OverwritesAndDeletesAValueSet()
        Dim lContext As ISelContext = DialogContext()
        Dim lController As New SelUIDialogController(lContext)
        Dim lResult As New SelUISaveSelectionResult
        lResult.Value = New SelUIKeyTextValue(String.Empty, "Nordic")
        ' A value with an empty key creates a new favourite each time. GetFavoritesList then fills
        ' Favourites, and Nordic, saved first, is expected at index 0.
        lController.SaveSelectionAsFavorite(Selection(lContext, "DK;NO"), lResult)
        lResult.Value = New SelUIKeyTextValue(String.Empty, "Iberia")
        lController.SaveSelectionAsFavorite(Selection(lContext, "ES;PT"), lResult)
        lController.GetFavoritesList()
        Dim lNordic As ISelPersonalValue = lContext.ValueSource.Favourites(0)

        lResult.Value = New SelUIKeyTextValue(lNordic.ValueSetId, "Nordic")
        ' Saving again under Nordic's ValueSetId replaces its content. Four children, not six,
        ' show that the two old values were overwritten rather than appended.
        lController.SaveSelectionAsFavorite(Selection(lContext, "DK;FI;NO;SE"), lResult)
        Assert.Equal(4, lContext.ValueSource.LoadFavouriteChildren(lContext.SelectionObject, Nothing, lNordic.ValueSetId).Count)

        ' After the delete, the list read again holds only Iberia.
        lContext.ValueSource.DeleteFavourites(lContext.SelectionObject, Nothing, "U", lNordic.ValueSetId)
        Assert.Equal(1, lController.GetFavoritesList().Count)
        Assert.Equal("Iberia", lContext.ValueSource.Favourites(0).ValueSetText)
    End Sub

    <Fact>
    Public Sub HistoryKeepsTheEntriesALoadLeftOut()
        Dim lContext As ISelContext = DialogContext()
        Dim lController As New SelUIDialogController(lContext)
        Dim lSelection As SelUISelection = Selection(lContext, "DE")
        ' The "S*" pattern is converted directly, not validated, so the history gets a pattern
        ' entry next to the single value DE.
        lSelection.Add(SelUIUtil.ToSelectionItem(SELConvert.ToSelectedValues("S*", lContext.SelectionObject, ";", False, False)(0), False, False))
        lController.AddToSelection(lSelection)
        lController.UpdateHistory(lController.Selection)

        Dim lFilter As SelPersFilterCondition() = SelUIUtil.GetFilterConditions(SelUIToolType.History, lContext)
        ' The load with False shows only one of the two entries. SaveHistory then writes the
        ' history back, and the load with True shows both with S* first, so saving kept the entry
        ' the first load left out.
        lContext.ValueSource.LoadHistory(lContext.SelectionObject, lFilter, False)
        Assert.Equal(1, lContext.ValueSource.History.Count)
        lContext.ValueSource.SaveHistory(lContext.SelectionObject)

        lContext.ValueSource.LoadHistory(lContext.SelectionObject, lFilter, True)
        Assert.Equal(2, lContext.ValueSource.History.Count)
        Assert.Equal("S*", lContext.ValueSource.History(0).TechName)
    End Sub
#End Region

End Class
