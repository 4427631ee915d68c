Option Strict On
Option Explicit On

''' <summary>
''' The value source that reads from the backend (SelRfcInterface). It serves every service
''' itself and holds what it has loaded until the next load replaces it.
''' </summary>
Public Class SelGetMetaData
    Implements ISelGetMetaData

#Region "Constants"
    ''' <summary>The data type of dates; the backend holds them as yyyyMMdd.</summary>
    Protected Const cDATE_TYPE As String = "DATS"
    ''' <summary>The info object of hierarchy versions.</summary>
    Private Const cVERSION_OBJECT As String = "0HIER_VERS"
    ''' <summary>The info object of key dates.</summary>
    Private Const cDATE_OBJECT As String = "0DATE"
    ''' <summary>The separator of entries in typed text.</summary>
    Private Const cINPUT_SEPARATOR As String = ";"
    ''' <summary>The setting names under which SaveSettings stores the user's choices.</summary>
    Private Const cSETTING_PRESENTATION As String = "PresentationType"
    Private Const cSETTING_TEXT_TYPE As String = "TextType"
    Private Const cSETTING_MAX_ROWS As String = "MaxRows"
    Private Const cSETTING_READ_MODE As String = "ReadMode"
    Private Const cSETTING_ATTRIBUTES As String = "Attributes"
#End Region

#Region "Member fields"
    ''' <summary>The backend the data is read from.</summary>
    Protected mRfc As SelRfcInterface
    Protected mVariables As ISelVariables
    Protected mValues As ISelSelectionValues
    Protected mSearchResults As ISelSelectionValues
    Protected mHierSearchResults As ISelSelectionValues
    Protected mHierNodeValues As ISelHierNodeValues
    Protected mHistory As ISelPersonalValues
    Protected mHierHistory As ISelPersonalValues
    Protected mFavourites As ISelPersonalValues
    ''' <summary>
    ''' The stored history entries that the last LoadHistory left out (by its filter), each with
    ''' the key of the shown entry that followed it (Nothing for none), and the info object they
    ''' belong to. SaveHistory writes them back in their place.
    ''' </summary>
    Private mHiddenHistory As New List(Of KeyValuePair(Of String, SelRfcPersonalValue))
    Private mHiddenHistoryInfoObject As String
#End Region

    Public Sub New(ByVal iRfc As SelRfcInterface)
        mRfc = iRfc
    End Sub

#Region "Services"
    ' The backend serves every service itself.

    Public Overridable ReadOnly Property SupportsVariables() As SELTSupport Implements ISelGetMetaData.SupportsVariables
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsValidations() As SELTSupport Implements ISelGetMetaData.SupportsValidations
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsSearch() As SELTSupport Implements ISelGetMetaData.SupportsSearch
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsHierNodes() As SELTSupport Implements ISelGetMetaData.SupportsHierNodes
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsValues() As SELTSupport Implements ISelGetMetaData.SupportsValues
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsHistory() As SELTSupport Implements ISelGetMetaData.SupportsHistory
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsHierHistory() As SELTSupport Implements ISelGetMetaData.SupportsHierHistory
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public ReadOnly Property SupportsSettings() As SELTSupport Implements ISelGetMetaData.SupportsSettings
        Get
            Return SELTSupport.Supported
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsContextFreeVariableConversion() As SELTSupport Implements ISelGetMetaData.SupportsContextFreeVariableConversion
        Get
            Return SELTSupport.Supported
        End Get
    End Property
#End Region

#Region "Loaded data"
    Public ReadOnly Property Variables() As ISelVariables Implements ISelGetMetaData.Variables
        Get
            Return mVariables
        End Get
    End Property

    Public ReadOnly Property Values() As ISelSelectionValues Implements ISelGetMetaData.Values
        Get
            Return mValues
        End Get
    End Property

    Public ReadOnly Property SearchResults() As ISelSelectionValues Implements ISelGetMetaData.SearchResults
        Get
            Return mSearchResults
        End Get
    End Property

    Public ReadOnly Property HierSearchResults() As ISelSelectionValues Implements ISelGetMetaData.HierSearchResults
        Get
            Return mHierSearchResults
        End Get
    End Property

    Public ReadOnly Property HierNodeValues() As ISelHierNodeValues Implements ISelGetMetaData.HierNodeValues
        Get
            Return mHierNodeValues
        End Get
    End Property

    Public ReadOnly Property History() As ISelPersonalValues Implements ISelGetMetaData.History
        Get
            Return mHistory
        End Get
    End Property

    Public ReadOnly Property HierHistory() As ISelPersonalValues Implements ISelGetMetaData.HierHistory
        Get
            Return mHierHistory
        End Get
    End Property

    Public ReadOnly Property Favourites() As ISelPersonalValues Implements ISelGetMetaData.Favourites
        Get
            Return mFavourites
        End Get
    End Property
#End Region

#Region "Info object, hierarchies and settings"
    ''' <summary>
    ''' Fills iInfoObject (a SelInfoObject) with what the backend says of the characteristic:
    ''' the kind and texts of its values, what the backend offers for it and its attributes with
    ''' the operators they allow. The options that the context's creator sets (multiplicities and
    ''' the writable Allow* flags) stay as they are. OKNotAllLoaded when the backend does not know it.
    ''' </summary>
    Public Overridable Function LoadInfoObject(ByVal iTechName As String, ByVal iInfoObject As ISelInfoObject) As SELTProcessResult Implements ISelDataProvider.LoadInfoObject
        Dim lRow As SelRfcInfoObject = InfoObjectRow(iTechName)
        Dim lInfoObject As SelInfoObject = TryCast(iInfoObject, SelInfoObject)
        If lRow Is Nothing OrElse lInfoObject Is Nothing Then
            Return SELTProcessResult.OKNotAllLoaded
        End If

        With lInfoObject
            .DisplayText = lRow.Text
            .DataType = lRow.DataType
            .AllowDirectInput = lRow.Allows("DirectInput")
            .AllowLowerCase = lRow.Allows("LowerCase")
            .AllowVariableOffset = lRow.Allows("VariableOffset")
            .AllowHierarchies = lRow.Allows("Hierarchies")
            .AllowHierarchyVariables = lRow.Allows("HierarchyVariables")
            .AllowOnlyHierarchies = lRow.Allows("OnlyHierarchies")
            .IsTempHierJoinAllowed = lRow.Allows("TempHierJoin")
            .AllowedTextTypes.ShortText = lRow.TextTypes.Contains("Short")
            .AllowedTextTypes.MediumText = lRow.TextTypes.Contains("Medium")
            .AllowedTextTypes.LongText = lRow.TextTypes.Contains("Long")
            .PresentationType = ToPresentation(lRow.Presentation)
            .TextType = ToTextType(lRow.TextType)
            .AllowedReadModes = ToReadModes(lRow.ReadModes)
            If .AllowedReadModes.Length > 0 AndAlso Not SELConvert.IsReadModeAllowed(.AllowedReadModes, .ReadMode) Then
                .ReadMode = .AllowedReadModes(0)
            End If
            .MaxRows = lRow.MaxRows
            .IsTimeDependent = lRow.TimeDependent
            .IsStructureTimeDependent = lRow.StructureTimeDependent
            .IsVersionDependent = lRow.VersionDependent
            .IsCompoundCharacteristic = lRow.Compound
            .BaseCharName = lRow.BaseCharName
            .IsDate = (lRow.DataType = cDATE_TYPE)
            .IsVersion = (lRow.TechName = cVERSION_OBJECT OrElse lRow.BaseCharName = cVERSION_OBJECT)
        End With
        SetAllowedOperators(lInfoObject, lRow.TextTypes.Count > 0)

        ' Attributes already held keep the user's settings.
        For lIndex As Integer = 0 To lRow.Attributes.Count - 1
            Dim lAttributeRow As SelRfcAttribute = lRow.Attributes(lIndex)
            If Not lInfoObject.Attributes.Contains(lAttributeRow.TechName) Then
                Dim lAttribute As New SelAttribute(lAttributeRow.TechName)
                Dim lAttributeObject As SelRfcInfoObject = InfoObjectRow(lAttributeRow.TechName)
                lAttribute.DisplayText = lAttributeRow.Text
                lAttribute.Visible = lAttributeRow.Visible
                lAttribute.Position = lIndex
                SetAllowedOperators(lAttribute, lAttributeObject IsNot Nothing AndAlso lAttributeObject.TextTypes.Count > 0)
                lAttribute.MetaDataLoaded = True
                CType(lInfoObject.Attributes, SelAttributes).Add(lAttribute)
            End If
        Next

        lInfoObject.MetaDataLoaded = True
        Return SELTProcessResult.OK
    End Function

    ''' <summary>
    ''' Replaces the content of iHierarchies (a SelHierarchies) by the characteristic's
    ''' hierarchies, one per version and validity period.
    ''' </summary>
    Public Overridable Function LoadHierarchies(ByVal iTechName As String, ByVal iHierarchies As ISelHierarchies) As SELTProcessResult Implements ISelDataProvider.LoadHierarchies
        Dim lHierarchies As SelHierarchies = TryCast(iHierarchies, SelHierarchies)
        If lHierarchies Is Nothing Then
            Return SELTProcessResult.OKNotAllLoaded
        End If
        lHierarchies.Clear()
        For Each lRow As SelRfcHierarchy In Cached("Hierarchies " & iTechName, Function() mRfc.ReadHierarchies(iTechName))
            lHierarchies.Add(ToHierarchy(lRow))
        Next
        Return SELTProcessResult.OK
    End Function

    ''' <summary>
    ''' Applies the settings the user saved for the characteristic: display, text type, maximum
    ''' number of values, read mode and the attributes shown in their order. A setting never saved
    ''' leaves the info object as it is.
    ''' </summary>
    Public Sub LoadSettings(ByVal iInfoObject As ISelInfoObject) Implements ISelDataProvider.LoadSettings
        Dim lSettings As Dictionary(Of String, String) = mRfc.ReadSettings(iInfoObject.TechName)
        Dim lSetting As String = Nothing

        If lSettings.TryGetValue(cSETTING_PRESENTATION, lSetting) Then
            iInfoObject.UserSetPresentationType = CType([Enum].Parse(GetType(SELTPresentation), lSetting), SELTPresentation)
        End If
        If lSettings.TryGetValue(cSETTING_TEXT_TYPE, lSetting) Then
            iInfoObject.TextType = CType([Enum].Parse(GetType(SELTTextType), lSetting), SELTTextType)
        End If
        If lSettings.TryGetValue(cSETTING_MAX_ROWS, lSetting) Then
            iInfoObject.MaxRows = Integer.Parse(lSetting, Globalization.CultureInfo.InvariantCulture)
        End If
        If lSettings.TryGetValue(cSETTING_READ_MODE, lSetting) Then
            iInfoObject.UserSetReadMode = CType([Enum].Parse(GetType(SELTReadMode), lSetting), SELTReadMode)
        End If
        If lSettings.TryGetValue(cSETTING_ATTRIBUTES, lSetting) Then
            ' As the settings dialog does: all hidden, then the shown ones moved to the front.
            For Each lAttribute As ISelAttribute In iInfoObject.Attributes
                lAttribute.Visible = False
            Next
            Dim lPosition As Integer = 0
            For Each lName As String In lSetting.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                If iInfoObject.Attributes.Contains(lName) Then
                    Dim lAttribute As ISelAttribute = iInfoObject.Attributes(lName)
                    iInfoObject.Attributes.Remove(lAttribute)
                    lAttribute.Visible = True
                    lAttribute.Position = lPosition
                    iInfoObject.Attributes.Insert(lPosition, lAttribute)
                    lPosition += 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores the user's settings of the characteristic (those LoadSettings applies).
    ''' </summary>
    Public Sub SaveSettings(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.SaveSettings
        Dim lSettings As New Dictionary(Of String, String)
        Dim lShown As New List(Of String)

        lSettings(cSETTING_PRESENTATION) = iInfoObject.UserSetPresentationType.ToString()
        lSettings(cSETTING_TEXT_TYPE) = iInfoObject.TextType.ToString()
        lSettings(cSETTING_MAX_ROWS) = iInfoObject.MaxRows.ToString(Globalization.CultureInfo.InvariantCulture)
        lSettings(cSETTING_READ_MODE) = iInfoObject.UserSetReadMode.ToString()
        For Each lAttribute As ISelAttribute In iInfoObject.Attributes
            If lAttribute.Visible Then
                lShown.Add(lAttribute.TechName)
            End If
        Next
        lSettings(cSETTING_ATTRIBUTES) = String.Join(",", lShown)
        mRfc.WriteSettings(iInfoObject.TechName, lSettings)
    End Sub
#End Region

#Region "Values and search"
    ''' <summary>
    ''' Loads into Values the characteristic's values that meet its selection conditions (only
    ''' those the user is authorized for with ShowOnlyAuthorizedValues), at most MaxRows of them
    ''' when MaxRows is not negative; with iReadAttributes also the keys and texts of iAttributes.
    ''' </summary>
    Public Sub LoadValues(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean) Implements ISelGetMetaData.LoadValues
        mValues = ReadSelectionValues(iInfoObject, iConditions, Nothing, iAttributes, iReadAttributes)
    End Sub

    ''' <summary>
    ''' Loads into SearchResults the values that meet both the characteristic's selection
    ''' conditions and the search conditions (see MatchesConditions), as LoadValues does.
    ''' </summary>
    Public Sub LoadSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean) Implements ISelGetMetaData.LoadSearchResults
        mSearchResults = ReadSelectionValues(iInfoObject, iInfoObject.SelectionConditions, iConditions, iAttributes, iReadAttributes)
    End Sub

    ''' <summary>
    ''' Loads into HierSearchResults the nodes and leaves of iHierarchy that meet every search
    ''' condition: below its ParentNodeId (anywhere without one), at most MaxSearchLevel levels
    ''' down from there when that is positive, and with the name or a text compared by its
    ''' operator with LowValue (no LowValue compares nothing). Each result is a value whose
    ''' IsLeafNode tells whether nodes hang below it.
    ''' </summary>
    Public Sub LoadHierSearchResults(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As ISelHierSelectionConditions, ByVal iAttributes As ISelAttributes, ByVal iHierarchy As ISelHierarchy) Implements ISelGetMetaData.LoadHierSearchResults
        Dim lResults As New SelSelectionValues
        Dim lNodes As List(Of SelRfcHierNode) = ReadNodes(iInfoObject.TechName, iHierarchy)
        Dim lNodesById As New Dictionary(Of String, SelRfcHierNode)
        For Each lNode As SelRfcHierNode In lNodes
            lNodesById(lNode.NodeId) = lNode
        Next

        For Each lNode As SelRfcHierNode In lNodes
            Dim lFound As Boolean = True
            If iConditions IsNot Nothing Then
                For Each lCondition As ISelHierSelectionCondition In iConditions
                    If Not NodeMeetsCondition(lNode, lCondition, lNodesById, iInfoObject.TextType) Then
                        lFound = False
                        Exit For
                    End If
                Next
            End If
            If lFound Then
                Dim lValue As New SelSelectionValue(lNode.Name, lNode.Name)
                SetTexts(lValue, lNode.ShortText, lNode.MediumText, lNode.LongText, iInfoObject.TextType)
                lValue.IsLeafNode = Not lNode.HasChildren
                lResults.Add(lValue)
            End If
        Next
        mHierSearchResults = lResults
    End Sub
#End Region

#Region "Hierarchy nodes"
    ''' <summary>
    ''' Loads the root nodes of iHierarchy into HierNodeValues; with iAllLevels every level below
    ''' them into their Children too. Without iWithLeaves only text nodes are read, not the
    ''' characteristic's values hanging in the hierarchy.
    ''' </summary>
    Public Sub LoadHierNodes(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iConditions As ISelHierSelectionConditions, ByVal iAllLevels As Boolean, ByVal iWithLeaves As Boolean) Implements ISelGetMetaData.LoadHierNodes
        Dim lRoots As New SelHierNodeValues
        AddChildNodes(ReadNodes(iInfoObject.TechName, iHierarchy), "", lRoots, iAllLevels, iWithLeaves, iInfoObject.TextType)
        mHierNodeValues = lRoots
    End Sub

    ''' <summary>
    ''' Loads the nodes one level below iParent (a SelHierNodeValue) into its Children, replacing
    ''' what they held.
    ''' </summary>
    Public Sub LoadChildNodes(ByVal iInfoObject As ISelInfoObject, ByVal iParent As ISelHierNodeValue, ByVal iConditions As ISelHierSelectionConditions, ByVal iHierarchy As ISelHierarchy) Implements ISelGetMetaData.LoadChildNodes
        Dim lChildren As SelHierNodeValues = CType(iParent.Children, SelHierNodeValues)
        lChildren.Clear()
        AddChildNodes(ReadNodes(iInfoObject.TechName, iHierarchy), iParent.NodeKey, lChildren, False, True, iInfoObject.TextType)
    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Loads into Variables the variables of the characteristic and of its reference
    ''' characteristic, and for a characteristic with hierarchies also those of the hierarchy
    ''' version and key date (the selectors filter them by type, date and version).
    ''' </summary>
    Public Overridable Sub LoadVariables(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.LoadVariables
        Dim lVariables As New SelVariables
        Dim lInfoObjects As New List(Of String)
        lInfoObjects.Add(iInfoObject.TechName)
        Dim lRow As SelRfcInfoObject = InfoObjectRow(iInfoObject.TechName)
        If lRow IsNot Nothing Then
            If lRow.BaseCharName <> "" Then
                lInfoObjects.Add(lRow.BaseCharName)
            End If
            If lRow.Allows("Hierarchies") Then
                lInfoObjects.Add(cVERSION_OBJECT)
                lInfoObjects.Add(cDATE_OBJECT)
            End If
        End If

        For Each lVariableRow As SelRfcVariable In Cached("Variables", Function() mRfc.ReadVariables())
            If lInfoObjects.Contains(lVariableRow.InfoObject) Then
                lVariables.Add(ToVariable(lVariableRow))
            End If
        Next
        mVariables = lVariables
    End Sub

    ''' <summary>
    ''' The values the variables stand for now, as selections of iInfoObject: those of value
    ''' variables with their texts and those of hierarchy node variables as nodes of their
    ''' hierarchy. Variables of other kinds and unknown ones give no value.
    ''' </summary>
    Public Sub GetValuesForVariables(ByVal iInfoObject As ISelInfoObject, ByVal iVariables As ISelVariables, ByRef cValues As ISelFullSelectedValues) Implements ISelGetMetaData.GetValuesForVariables
        Dim lRows As New Dictionary(Of String, SelRfcVariable)
        For Each lRow As SelRfcVariable In Cached("Variables", Function() mRfc.ReadVariables())
            lRows(lRow.TechName) = lRow
        Next

        cValues = New SelSelectedValues("")
        For Each lVariable As ISelVariable In iVariables
            Dim lRow As SelRfcVariable = Nothing
            If Not lRows.TryGetValue(lVariable.TechName, lRow) Then
                Continue For
            End If
            For Each lVariableValue As SelRfcVariableValue In lRow.Values
                If lRow.Type = "Value" Then
                    cValues.Add(ToSelectedValue(lVariableValue, lRow.InfoObject, iInfoObject))
                ElseIf lRow.Type = "HierarchyNode" Then
                    Dim lNode As ISelFullSelectedValue = FindNodeValue(iInfoObject, FindHierarchy(iInfoObject.TechName, lRow.Hierarchy), lVariableValue.Low)
                    If lNode IsNot Nothing Then
                        lNode.ValueSign = lVariableValue.Sign
                        cValues.Add(lNode)
                    End If
                End If
            Next
        Next
    End Sub
#End Region

#Region "Personal values"
    ''' <summary>
    ''' Loads into History the user's history of the characteristic, most recent first: the
    ''' entries iFilter admits (see PassesFilter), patterns only with iAllowContainsPattern.
    ''' </summary>
    Public Sub LoadHistory(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iAllowContainsPattern As Boolean) Implements ISelGetMetaData.LoadHistory
        Dim lHistory As New SelPersonalValues("")
        Dim lHidden As New List(Of KeyValuePair(Of String, SelRfcPersonalValue))
        Dim lPending As New List(Of SelRfcPersonalValue)
        For Each lRow As SelRfcPersonalValue In mRfc.ReadHistory(iInfoObject.TechName)
            Dim lValue As SelPersonalValue = ToPersonalValue(lRow, iInfoObject.TechName)
            If PassesFilter(lValue, iFilter) AndAlso (iAllowContainsPattern OrElse lValue.Operator <> SELTOperatorType.CP) _
               AndAlso Not lHistory.Contains(lValue.Key) Then
                lHistory.Add(lValue)
                For Each lPendingRow As SelRfcPersonalValue In lPending
                    lHidden.Add(New KeyValuePair(Of String, SelRfcPersonalValue)(lValue.Key, lPendingRow))
                Next
                lPending.Clear()
            Else
                lPending.Add(lRow)
            End If
        Next
        For Each lPendingRow As SelRfcPersonalValue In lPending
            lHidden.Add(New KeyValuePair(Of String, SelRfcPersonalValue)(Nothing, lPendingRow))
        Next
        mHiddenHistory = lHidden
        mHiddenHistoryInfoObject = iInfoObject.TechName
        mHistory = lHistory
    End Sub

    ''' <summary>
    ''' Loads into HierHistory the history entries of the characteristic made in iHierarchy (of
    ''' its name, and of its version where both name one) and the value sets, as iFilter admits
    ''' them. No hierarchy gives no entry.
    ''' </summary>
    Public Sub LoadHierHistory(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iFilter As SelPersFilterCondition()) Implements ISelGetMetaData.LoadHierHistory
        Dim lHistory As New SelPersonalValues("")
        If iHierarchy IsNot Nothing Then
            For Each lRow As SelRfcPersonalValue In mRfc.ReadHistory(iInfoObject.TechName)
                Dim lValue As SelPersonalValue = ToPersonalValue(lRow, iInfoObject.TechName)
                Dim lInHierarchy As Boolean = lRow.HierName = iHierarchy.TechName _
                    AndAlso (String.IsNullOrEmpty(lRow.HierVersion) OrElse String.IsNullOrEmpty(iHierarchy.Version) OrElse lRow.HierVersion = iHierarchy.Version)
                If (lInHierarchy OrElse lValue.LowFlag = SELTPersValFlag.ValueSet) AndAlso PassesFilter(lValue, iFilter) _
                   AndAlso Not lHistory.Contains(lValue.Key) Then
                    lHistory.Add(lValue)
                End If
            Next
        End If
        mHierHistory = lHistory
    End Sub

    ''' <summary>
    ''' Stores History as the user's history of the characteristic, with the stored entries the
    ''' last LoadHistory left out each before the entry it preceded (at the end when that is
    ''' gone). Nothing is stored before History is loaded.
    ''' </summary>
    Public Sub SaveHistory(ByVal iInfoObject As ISelInfoObject) Implements ISelGetMetaData.SaveHistory
        If mHistory Is Nothing Then
            Return
        End If
        Dim lRows As New List(Of SelRfcPersonalValue)
        For Each lValue As ISelPersonalValue In mHistory
            lRows.Add(ToRfcPersonalValue(lValue))
        Next
        If mHiddenHistoryInfoObject = iInfoObject.TechName Then
            For Each lHidden As KeyValuePair(Of String, SelRfcPersonalValue) In mHiddenHistory
                If Not mHistory.Contains(lHidden.Value.Key) Then
                    Dim lNext As Integer = lRows.FindIndex(Function(iRow As SelRfcPersonalValue) lHidden.Key IsNot Nothing AndAlso iRow.Key = lHidden.Key)
                    lRows.Insert(If(lNext < 0, lRows.Count, lNext), lHidden.Value)
                End If
            Next
        End If
        mRfc.WriteHistory(iInfoObject.TechName, lRows)
    End Sub

    ''' <summary>
    ''' Loads into Favourites the user's favourites of the characteristic: the saved value sets
    ''' (their values are read by LoadFavouriteChildren) and single entries iFilter admits.
    ''' iUser ("U", the logged-on user) needs no choice here: the backend keeps one user's data.
    ''' </summary>
    Public Sub LoadFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String) Implements ISelGetMetaData.LoadFavourites
        Dim lFavourites As New SelPersonalValues("")
        For Each lRow As SelRfcPersonalValue In mRfc.ReadFavourites(iInfoObject.TechName)
            Dim lValue As SelPersonalValue = ToPersonalValue(lRow, iInfoObject.TechName)
            If PassesFilter(lValue, iFilter) AndAlso Not lFavourites.Contains(lValue.Key) Then
                lFavourites.Add(lValue)
            End If
        Next
        mFavourites = lFavourites
    End Sub

    ''' <summary>
    ''' The values of the saved value set iValueSetId that iFilter admits; empty for an unknown
    ''' value set.
    ''' </summary>
    Public Function LoadFavouriteChildren(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iValueSetId As String) As ISelPersonalValues Implements ISelGetMetaData.LoadFavouriteChildren
        Dim lChildren As New SelPersonalValues("")
        Dim lValueSet As SelRfcPersonalValue = FindValueSet(mRfc.ReadFavourites(iInfoObject.TechName), iValueSetId)
        If lValueSet IsNot Nothing Then
            For Each lRow As SelRfcPersonalValue In lValueSet.Children
                Dim lValue As SelPersonalValue = ToPersonalValue(lRow, iInfoObject.TechName)
                If PassesFilter(lValue, iFilter) AndAlso Not lChildren.Contains(lValue.Key) Then
                    lChildren.Add(lValue)
                End If
            Next
        End If
        Return lChildren
    End Function

    ''' <summary>
    ''' Saves iValues as the value set iKey with the text iText: an existing value set of that
    ''' id is overwritten, for an empty or unknown iKey a new one is made.
    ''' </summary>
    Public Sub SaveUserFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iValues As ISelPersonalValues, ByVal iKey As String, ByVal iText As String) Implements ISelGetMetaData.SaveUserFavourites
        Dim lRows As List(Of SelRfcPersonalValue) = mRfc.ReadFavourites(iInfoObject.TechName)
        Dim lValueSet As SelRfcPersonalValue = FindValueSet(lRows, iKey)
        If lValueSet Is Nothing Then
            lValueSet = New SelRfcPersonalValue
            lValueSet.ValueSetId = NewValueSetId(lRows.Concat(mRfc.ReadHistory(iInfoObject.TechName)))
            lRows.Add(lValueSet)
        End If
        lValueSet.Key = lValueSet.ValueSetId
        lValueSet.LowFlag = SELTPersValFlag.ValueSet.ToString()
        lValueSet.Operator = SELConvert.ToAbap(SELTOperatorType.EQ)
        lValueSet.Sign = SELConvert.ToAbap(SELTSignType.Including)
        lValueSet.TechName = iText
        lValueSet.DisplayText = iText
        lValueSet.ValueSetText = iText
        lValueSet.Children.Clear()
        For Each lValue As ISelPersonalValue In iValues
            lValueSet.Children.Add(ToRfcPersonalValue(lValue))
        Next
        mRfc.WriteFavourites(iInfoObject.TechName, lRows)
    End Sub

    ''' <summary>
    ''' Deletes the saved value set iValueSetId of the characteristic, with its entries in the
    ''' history. Favourites and History are left to the caller.
    ''' </summary>
    Public Sub DeleteFavourites(ByVal iInfoObject As ISelInfoObject, ByVal iFilter As SelPersFilterCondition(), ByVal iUser As String, ByVal iValueSetId As String) Implements ISelGetMetaData.DeleteFavourites
        Dim lRows As List(Of SelRfcPersonalValue) = mRfc.ReadFavourites(iInfoObject.TechName)
        Dim lValueSet As SelRfcPersonalValue = FindValueSet(lRows, iValueSetId)
        If lValueSet IsNot Nothing Then
            lRows.Remove(lValueSet)
            mRfc.WriteFavourites(iInfoObject.TechName, lRows)
            Dim lHistory As List(Of SelRfcPersonalValue) = mRfc.ReadHistory(iInfoObject.TechName)
            lHistory.RemoveAll(Function(iRow As SelRfcPersonalValue) ToPersValFlag(iRow.LowFlag) = SELTPersValFlag.ValueSet AndAlso iRow.ValueSetId = iValueSetId)
            mRfc.WriteHistory(iInfoObject.TechName, lHistory)
        End If
    End Sub
#End Region

#Region "Validation"
    ''' <summary>
    ''' Reads the entries typed in iInput (separated by ";": single keys, "!" excludes, "&gt;=",
    ''' "&lt;=", "&gt;", "&lt;" compare, "low-high" ranges unless the characteristic allows no
    ''' ranges, "*" patterns; see SELConvert.ToSelectedValues) and puts each into
    ''' cValidValues, completed with its texts, or into cInvalidValues: an entry that cannot be
    ''' read, a pattern (no master data value) and an entry with a key the characteristic does not
    ''' have. In iHierarchy single keys are its nodes and leaves. cMessage names the invalid
    ''' entries, "" when there are none.
    ''' </summary>
    Public Sub ValidateInputString(ByVal iInput As String, ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByRef cValidValues As ISelFullSelectedValues, ByRef cInvalidValues As ISelFullSelectedValues, ByRef cMessage As String) Implements ISelGetMetaData.ValidateInputString
        If cValidValues Is Nothing Then
            cValidValues = New SelSelectedValues("")
        Else
            cValidValues.Clear()
        End If
        If cInvalidValues Is Nothing Then
            cInvalidValues = New SelSelectedValues("")
        Else
            cInvalidValues.Clear()
        End If

        Dim lNoRanges As Boolean = (iInfoObject.RangeMultiplicity = SELTMultiplicity.None)
        For Each lEntry As ISelFullSelectedValue In SELConvert.ToSelectedValues(iInput, iInfoObject, cINPUT_SEPARATOR, lNoRanges, False)
            Dim lValue As SelSelectedValue = CType(lEntry, SelSelectedValue)
            Dim lValid As ISelFullSelectedValue = Nothing
            If lValue.LowFlag = SELTLowHighFlag.Value AndAlso Not IsPattern(lValue.ValueOperator) Then
                If iHierarchy IsNot Nothing AndAlso lValue.ValueOperator = SELConvert.ToAbap(SELTOperatorType.EQ) Then
                    lValid = FindNodeValue(iInfoObject, iHierarchy, ToKeyCase(lValue.ValueLowExt, iInfoObject))
                    If lValid IsNot Nothing Then
                        lValid.ValueSign = lValue.ValueSign
                    End If
                ElseIf CompleteValue(lValue, iInfoObject, False) Then
                    lValid = lValue
                End If
            End If
            If lValid IsNot Nothing Then
                cValidValues.Add(lValid)
            Else
                cInvalidValues.Add(lValue)
            End If
        Next

        cMessage = ""
        If cInvalidValues.Count > 0 Then
            cMessage = SELTexts.ValueNotInMasterData & " : "
            For Each lValue As ISelFullSelectedValue In cInvalidValues
                cMessage = cMessage & lValue.ValueLowExt & "; "
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks the values of cValues and completes them in place with keys and texts: a value is
    ''' read from its internal key (ValueLowInt) where it has one, else from its external key; a
    ''' node is looked up in the hierarchy it names. Values the characteristic or hierarchy does
    ''' not have are removed. Variables, patterns and entries without a fixed value stay as they
    ''' are.
    ''' </summary>
    Public Sub ValidateHierSelections(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal cValues As ISelFullSelectedValues) Implements ISelGetMetaData.ValidateHierSelections
        If cValues Is Nothing Then
            Return
        End If
        Dim lChecked As New List(Of ISelFullSelectedValue)
        For Each lValue As ISelFullSelectedValue In cValues
            Dim lFullValue As SelSelectedValue = TryCast(lValue, SelSelectedValue)
            If lFullValue Is Nothing OrElse lValue.LowFlag <> SELTLowHighFlag.Value OrElse IsPattern(lValue.ValueOperator) Then
                lChecked.Add(lValue)
            ElseIf lValue.HierNameFlag = SELTLowHighFlag.Value Then
                Dim lHierarchy As New SelHierarchy(lValue.HierName, lValue.HierVersion)
                lHierarchy.DateTo = lValue.HierDateTo
                Dim lNode As ISelFullSelectedValue = FindNodeValue(iInfoObject, lHierarchy, KeyOf(lValue.ValueLowInt, lValue.ValueLowExt))
                If lNode IsNot Nothing Then
                    lFullValue.ValueLowInt = lNode.ValueLowInt
                    lFullValue.ValueLowIntNC = lNode.ValueLowIntNC
                    lFullValue.ValueLowExt = lNode.ValueLowExt
                    lFullValue.ValueLowExtNC = lNode.ValueLowExtNC
                    lFullValue.ValueLowText = lNode.ValueLowText
                    lFullValue.NodeIObjName = lNode.NodeIObjName
                    lFullValue.Tag = lNode.Tag
                    lChecked.Add(lValue)
                End If
            ElseIf CompleteValue(lFullValue, iInfoObject, True) Then
                lChecked.Add(lValue)
            End If
        Next
        cValues.Clear()
        For Each lValue As ISelFullSelectedValue In lChecked
            cValues.Add(lValue)
        Next
    End Sub
#End Region

#Region "Backend rows"
    ''' <summary>
    ''' The rows the values of iInfoObjectName are made of: its master data, with
    ''' iOnlyAuthorized only the values the user is authorized for.
    ''' </summary>
    Protected Overridable Function ReadValueRows(ByVal iInfoObjectName As String, ByVal iOnlyAuthorized As Boolean) As List(Of SelRfcValue)
        Return Cached("MasterData " & iInfoObjectName & " " & iOnlyAuthorized, Function() mRfc.ReadMasterData(iInfoObjectName, iOnlyAuthorized))
    End Function

    ''' <summary>
    ''' The values of the characteristic that meet iConditions and iSearchConditions (either may
    ''' be Nothing), at most MaxRows of them unless that is negative.
    ''' </summary>
    Private Function ReadSelectionValues(ByVal iInfoObject As ISelInfoObject, ByVal iConditions As IEnumerable, ByVal iSearchConditions As IEnumerable, _
                                         ByVal iAttributes As ISelAttributes, ByVal iReadAttributes As Boolean) As SelSelectionValues
        Dim lValues As New SelSelectionValues
        Dim lAttributeRows As New Dictionary(Of String, Dictionary(Of String, SelRfcValue))
        For Each lRow As SelRfcValue In ReadValueRows(iInfoObject.TechName, iInfoObject.ShowOnlyAuthorizedValues)
            If iInfoObject.MaxRows >= 0 AndAlso lValues.Count >= iInfoObject.MaxRows Then
                Exit For
            End If
            If MatchesConditions(lRow, iConditions, iInfoObject, lAttributeRows) AndAlso MatchesConditions(lRow, iSearchConditions, iInfoObject, lAttributeRows) Then
                Dim lValue As New SelSelectionValue(lRow.Key, lRow.Key)
                SetTexts(lValue, lRow.ShortText, lRow.MediumText, lRow.LongText, iInfoObject.TextType)
                If iReadAttributes AndAlso iAttributes IsNot Nothing Then
                    For Each lAttribute As ISelAttribute In iAttributes
                        Dim lKey As String = Nothing
                        If lRow.Attributes.TryGetValue(lAttribute.TechName, lKey) Then
                            lValue.SetAttribute(lAttribute.TechName, lKey, AttributeText(lAttribute.TechName, lKey, lAttributeRows))
                        End If
                    Next
                End If
                lValues.Add(lValue)
            End If
        Next
        Return lValues
    End Function

    ''' <summary>
    ''' The value rows of iInfoObjectName by key, read once per load into cRows.
    ''' </summary>
    Private Function ValueRowsByKey(ByVal iInfoObjectName As String, ByVal cRows As Dictionary(Of String, Dictionary(Of String, SelRfcValue))) As Dictionary(Of String, SelRfcValue)
        Dim lRows As Dictionary(Of String, SelRfcValue) = Nothing
        If Not cRows.TryGetValue(iInfoObjectName, lRows) Then
            lRows = New Dictionary(Of String, SelRfcValue)
            For Each lRow As SelRfcValue In ReadValueRows(iInfoObjectName, False)
                lRows(lRow.Key) = lRow
            Next
            cRows(iInfoObjectName) = lRows
        End If
        Return lRows
    End Function

    ''' <summary>The text of an attribute value (its own master data); Nothing when it has none.</summary>
    Private Function AttributeText(ByVal iAttribute As String, ByVal iKey As String, ByVal cRows As Dictionary(Of String, Dictionary(Of String, SelRfcValue))) As String
        Dim lRow As SelRfcValue = Nothing
        If ValueRowsByKey(iAttribute, cRows).TryGetValue(iKey, lRow) Then
            Return TextOf(lRow.ShortText, lRow.MediumText, lRow.LongText, SELTTextType.Standard)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' All nodes of iHierarchy: of its name and version, valid on its DateTo where it has one.
    ''' </summary>
    Private Function ReadNodes(ByVal iInfoObjectName As String, ByVal iHierarchy As ISelHierarchy) As List(Of SelRfcHierNode)
        If iHierarchy Is Nothing Then
            Return New List(Of SelRfcHierNode)
        End If
        Return Cached(String.Join(" ", "Nodes", iInfoObjectName, iHierarchy.TechName, iHierarchy.Version, iHierarchy.DateTo), _
                      Function() mRfc.ReadHierarchyNodes(iInfoObjectName, iHierarchy.TechName, iHierarchy.Version, iHierarchy.DateTo))
    End Function

    ''' <summary>The backend's row of the info object; Nothing when it has none.</summary>
    Private Function InfoObjectRow(ByVal iTechName As String) As SelRfcInfoObject
        Return Cached("InfoObject " & iTechName, Function() mRfc.ReadInfoObject(iTechName))
    End Function

    ''' <summary>
    ''' The rows SELDataCache keeps under iKey; read with iRead from the backend and kept there
    ''' when it keeps none (after ClearCache).
    ''' </summary>
    Private Shared Function Cached(Of T As Class)(ByVal iKey As String, ByVal iRead As Func(Of T)) As T
        Dim lRows As T = TryCast(SELDataCache.GetEntry(iKey), T)
        If lRows Is Nothing Then
            lRows = iRead()
            SELDataCache.SetEntry(iKey, lRows)
        End If
        Return lRows
    End Function

    ''' <summary>
    ''' Adds to cTarget the nodes below iParentId (leaves only with iWithLeaves), with
    ''' iAllLevels each with its own subtree in Children.
    ''' </summary>
    Private Shared Sub AddChildNodes(ByVal iNodes As List(Of SelRfcHierNode), ByVal iParentId As String, ByVal cTarget As SelHierNodeValues, _
                                     ByVal iAllLevels As Boolean, ByVal iWithLeaves As Boolean, ByVal iTextType As SELTTextType)
        For Each lRow As SelRfcHierNode In iNodes
            If lRow.ParentId = iParentId AndAlso (iWithLeaves OrElse IsTextNode(lRow)) Then
                Dim lNode As New SelHierNodeValue(lRow.Name, lRow.NodeId, lRow.ParentId)
                lNode.HasChildren = iNodes.Exists(Function(iChild As SelRfcHierNode) iChild.ParentId = lRow.NodeId AndAlso (iWithLeaves OrElse IsTextNode(iChild)))
                lNode.ShortText = lRow.ShortText
                lNode.MediumText = lRow.MediumText
                lNode.LongText = lRow.LongText
                lNode.DisplayText = TextOf(lRow.ShortText, lRow.MediumText, lRow.LongText, iTextType)
                If iAllLevels Then
                    AddChildNodes(iNodes, lRow.NodeId, CType(lNode.Children, SelHierNodeValues), True, iWithLeaves, iTextType)
                End If
                cTarget.Add(lNode)
            End If
        Next
    End Sub

    Private Shared Function IsTextNode(ByVal iNode As SelRfcHierNode) As Boolean
        Return iNode.InfoObject = "0HIER_NODE"
    End Function

    ''' <summary>The hierarchy of that name (the first version and period); Nothing when none.</summary>
    Private Function FindHierarchy(ByVal iInfoObjectName As String, ByVal iHierarchyName As String) As ISelHierarchy
        For Each lRow As SelRfcHierarchy In Cached("Hierarchies " & iInfoObjectName, Function() mRfc.ReadHierarchies(iInfoObjectName))
            If lRow.TechName = iHierarchyName Then
                Return ToHierarchy(lRow)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The node or leaf named iName in iHierarchy as a selection in that hierarchy; Nothing when
    ''' the hierarchy has none of that name.
    ''' </summary>
    Private Function FindNodeValue(ByVal iInfoObject As ISelInfoObject, ByVal iHierarchy As ISelHierarchy, ByVal iName As String) As ISelFullSelectedValue
        For Each lRow As SelRfcHierNode In ReadNodes(iInfoObject.TechName, iHierarchy)
            If lRow.Name = iName Then
                Dim lNode As New SelHierNodeValue(lRow.Name, lRow.NodeId, lRow.ParentId)
                lNode.HasChildren = lRow.HasChildren
                lNode.DisplayText = TextOf(lRow.ShortText, lRow.MediumText, lRow.LongText, iInfoObject.TextType)
                Return SELConvert.ToSelectedValue(lNode, iHierarchy, iInfoObject)
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Conditions"
    ''' <summary>
    ''' True when iRow meets iConditions (ISelSelectionCondition; Nothing or none are met by
    ''' every row). Conditions on one field (object and format) work as a selection table: the
    ''' row must meet one including condition, if there is any, and no excluding one. Conditions
    ''' on different fields must all be met. A field is the key (format Key or ExtKey) or the text
    ''' of the characteristic (ObjName empty or its name) or of one of its attributes.
    ''' </summary>
    Private Function MatchesConditions(ByVal iRow As SelRfcValue, ByVal iConditions As IEnumerable, ByVal iInfoObject As ISelInfoObject, _
                                       ByVal cAttributeRows As Dictionary(Of String, Dictionary(Of String, SelRfcValue))) As Boolean
        If iConditions Is Nothing Then
            Return True
        End If
        ' Per field: has an including condition, meets one, meets an excluding one.
        Dim lFields As New Dictionary(Of String, Boolean())
        For Each lCondition As ISelSelectionCondition In iConditions
            Dim lObjName As String = lCondition.ObjName
            If String.IsNullOrEmpty(lObjName) Then
                lObjName = iInfoObject.TechName
            End If
            Dim lField As String = lObjName & "|" & CInt(lCondition.PresentationFormat).ToString()
            If Not lFields.ContainsKey(lField) Then
                lFields(lField) = New Boolean() {False, False, False}
            End If
            Dim lHigh As String = Nothing
            If TypeOf lCondition Is ISelHierSelectionCondition Then
                lHigh = CType(lCondition, ISelHierSelectionCondition).HighValue
            End If
            Dim lMet As Boolean = Compare(FieldOf(iRow, lObjName, lCondition.PresentationFormat, iInfoObject, cAttributeRows), _
                                          lCondition.Operator, lCondition.LowValue, lHigh, IsNumericObject(lObjName))
            If lCondition.Sign = SELTSignType.Excluding Then
                lFields(lField)(2) = lFields(lField)(2) OrElse lMet
            Else
                lFields(lField)(0) = True
                lFields(lField)(1) = lFields(lField)(1) OrElse lMet
            End If
        Next
        For Each lState As Boolean() In lFields.Values
            If lState(2) OrElse (lState(0) AndAlso Not lState(1)) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>The field of iRow a condition on iObjName in iFormat reads; Nothing when the row has none.</summary>
    Private Function FieldOf(ByVal iRow As SelRfcValue, ByVal iObjName As String, ByVal iFormat As SELTPresFormat, ByVal iInfoObject As ISelInfoObject, _
                             ByVal cAttributeRows As Dictionary(Of String, Dictionary(Of String, SelRfcValue))) As String
        Dim lIsKey As Boolean = (iFormat = SELTPresFormat.SELTPresFormatKey OrElse iFormat = SELTPresFormat.SELTPresFormatExtKey OrElse iFormat = SELTPresFormat.SELTPresViewInternal)
        If iObjName = iInfoObject.TechName Then
            If lIsKey Then
                Return iRow.Key
            End If
            Return TextOf(iRow.ShortText, iRow.MediumText, iRow.LongText, iInfoObject.TextType)
        End If
        Dim lKey As String = Nothing
        If Not iRow.Attributes.TryGetValue(iObjName, lKey) Then
            Return Nothing
        End If
        If lIsKey Then
            Return lKey
        End If
        Return AttributeText(iObjName, lKey, cAttributeRows)
    End Function

    ''' <summary>True when the values of the info object compare as numbers.</summary>
    Private Function IsNumericObject(ByVal iInfoObjectName As String) As Boolean
        Dim lRow As SelRfcInfoObject = InfoObjectRow(iInfoObjectName)
        Return lRow IsNot Nothing AndAlso SELConvert.isDataTypeNumeric(lRow.DataType)
    End Function

    ''' <summary>
    ''' True when iValue compares with iLow (and iHigh for BT and NB) by iOperator. Values compare
    ''' as numbers with iNumeric where both are numbers, otherwise as text without regard to case;
    ''' CP matches a pattern ("*" any text, "+" one character). No value meets nothing.
    ''' </summary>
    Private Shared Function Compare(ByVal iValue As String, ByVal iOperator As SELTOperatorType, ByVal iLow As String, ByVal iHigh As String, ByVal iNumeric As Boolean) As Boolean
        If iValue Is Nothing Then
            Return False
        End If
        Select Case iOperator
            Case SELTOperatorType.EQ
                Return Order(iValue, iLow, iNumeric) = 0
            Case SELTOperatorType.NE
                Return Order(iValue, iLow, iNumeric) <> 0
            Case SELTOperatorType.LT
                Return Order(iValue, iLow, iNumeric) < 0
            Case SELTOperatorType.LE
                Return Order(iValue, iLow, iNumeric) <= 0
            Case SELTOperatorType.GT
                Return Order(iValue, iLow, iNumeric) > 0
            Case SELTOperatorType.GE
                Return Order(iValue, iLow, iNumeric) >= 0
            Case SELTOperatorType.BT
                Return Order(iValue, iLow, iNumeric) >= 0 AndAlso Order(iValue, iHigh, iNumeric) <= 0
            Case SELTOperatorType.NB
                Return Not (Order(iValue, iLow, iNumeric) >= 0 AndAlso Order(iValue, iHigh, iNumeric) <= 0)
            Case SELTOperatorType.CP
                Return MatchesPattern(iValue, iLow)
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function Order(ByVal iValue As String, ByVal iBound As String, ByVal iNumeric As Boolean) As Integer
        Dim lValue As Decimal
        Dim lBound As Decimal
        If iNumeric AndAlso Decimal.TryParse(iValue, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, lValue) _
           AndAlso Decimal.TryParse(iBound, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, lBound) Then
            Return Decimal.Compare(lValue, lBound)
        End If
        Return String.Compare(iValue, If(iBound, ""), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function MatchesPattern(ByVal iValue As String, ByVal iPattern As String) As Boolean
        Dim lExpression As String = "^" & Text.RegularExpressions.Regex.Escape(If(iPattern, "")).Replace("\*", ".*").Replace("\+", ".") & "$"
        Return Text.RegularExpressions.Regex.IsMatch(iValue, lExpression, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
    End Function

    ''' <summary>
    ''' True when iNode meets the hierarchy search condition (see LoadHierSearchResults).
    ''' </summary>
    Private Shared Function NodeMeetsCondition(ByVal iNode As SelRfcHierNode, ByVal iCondition As ISelHierSelectionCondition, _
                                               ByVal iNodesById As Dictionary(Of String, SelRfcHierNode), ByVal iTextType As SELTTextType) As Boolean
        ' Levels below the start node; the root nodes are one level below the hierarchy.
        Dim lDepth As Integer = 0
        Dim lNode As SelRfcHierNode = iNode
        Dim lStart As String = If(iCondition.ParentNodeId, "")
        Do
            lDepth += 1
            If lNode.ParentId = lStart Then
                Exit Do
            End If
            If Not iNodesById.TryGetValue(lNode.ParentId, lNode) Then
                Return False
            End If
        Loop
        If iCondition.MaxSearchLevel > 0 AndAlso lDepth > iCondition.MaxSearchLevel Then
            Return False
        End If
        If String.IsNullOrEmpty(iCondition.LowValue) Then
            Return True
        End If
        Dim lMet As Boolean = Compare(iNode.Name, iCondition.Operator, iCondition.LowValue, iCondition.HighValue, False) _
            OrElse Compare(TextOf(iNode.ShortText, iNode.MediumText, iNode.LongText, iTextType), iCondition.Operator, iCondition.LowValue, iCondition.HighValue, False)
        Return lMet <> (iCondition.Sign = SELTSignType.Excluding)
    End Function

    ''' <summary>
    ''' True when iFilter admits the personal value: no filter (or an empty one) admits all, a
    ''' value set is always admitted (its values are filtered when read). Otherwise, as in a
    ''' selection, a condition matches the values of its kind (ConcatenatedValue counts as Value),
    ''' included or excluded ones alike, a condition for single values (SVAR, ALL) only those with
    ''' the operator EQ; a matching Positive condition admits the value, a Negative one leaves it out.
    ''' </summary>
    Private Shared Function PassesFilter(ByVal iValue As ISelPersonalValue, ByVal iFilter As SelPersFilterCondition()) As Boolean
        If iFilter Is Nothing OrElse iFilter.Length = 0 OrElse iValue.LowFlag = SELTPersValFlag.ValueSet Then
            Return True
        End If
        Dim lAdmitted As Boolean = False
        For Each lCondition As SelPersFilterCondition In iFilter
            If KindOf(lCondition.ValueFlag) = KindOf(iValue.LowFlag) _
               AndAlso (iValue.Operator = SELTOperatorType.EQ OrElse _
                        (lCondition.ParameterSelection <> SELTParameterSelection.SVAR AndAlso lCondition.ParameterSelection <> SELTParameterSelection.ALL)) Then
                If lCondition.Sign = SELTSignType.Negative Then
                    Return False
                End If
                lAdmitted = True
            End If
        Next
        Return lAdmitted
    End Function

    Private Shared Function KindOf(ByVal iFlag As SELTPersValFlag) As SELTPersValFlag
        If iFlag = SELTPersValFlag.ConcatenatedValue Then
            Return SELTPersValFlag.Value
        End If
        Return iFlag
    End Function

    Private Shared Function IsPattern(ByVal iOperator As String) As Boolean
        Return iOperator = SELConvert.ToAbap(SELTOperatorType.CP) OrElse iOperator = SELTOperatorString.NP.ToString()
    End Function
#End Region

#Region "Conversions"
    ''' <summary>
    ''' Completes the low value and, for a comparison of two bounds, the high value of cValue with
    ''' internal and external key and text. False when a bound is no value of the characteristic:
    ''' not in its master data, or for dates no date (internal yyyyMMdd; external in the
    ''' culture's short form, yyyyMMdd or yyyy-MM-dd). Values of an info object the backend does
    ''' not know are taken as they are.
    ''' </summary>
    ''' <param name="iFromStored">The value was stored: read ValueLowInt where set, else ValueLowExt.</param>
    Private Function CompleteValue(ByVal cValue As SelSelectedValue, ByVal iInfoObject As ISelInfoObject, ByVal iFromStored As Boolean) As Boolean
        Dim lInt As String = Nothing
        Dim lExt As String = Nothing
        Dim lText As String = Nothing
        Dim lInternal As Boolean = iInfoObject.UserEntryInInternalFormat OrElse (iFromStored AndAlso Not String.IsNullOrEmpty(cValue.ValueLowInt))

        If Not KnownValue(If(lInternal, cValue.ValueLowInt, cValue.ValueLowExt), lInternal, iInfoObject, lInt, lExt, lText) Then
            Return False
        End If
        If cValue.HighFlag = SELTLowHighFlag.Value Then
            Dim lHighInt As String = Nothing
            Dim lHighExt As String = Nothing
            Dim lHighText As String = Nothing
            lInternal = iInfoObject.UserEntryInInternalFormat OrElse (iFromStored AndAlso Not String.IsNullOrEmpty(cValue.ValueHighInt))
            If Not KnownValue(If(lInternal, cValue.ValueHighInt, cValue.ValueHighExt), lInternal, iInfoObject, lHighInt, lHighExt, lHighText) Then
                Return False
            End If
            cValue.ValueHighInt = lHighInt
            cValue.ValueHighIntNC = lHighInt
            cValue.ValueHighExt = lHighExt
            cValue.ValueHighExtNC = lHighExt
            cValue.ValueHighText = lHighText
        End If
        cValue.ValueLowInt = lInt
        cValue.ValueLowIntNC = lInt
        cValue.ValueLowExt = lExt
        cValue.ValueLowExtNC = lExt
        cValue.ValueLowText = lText
        cValue.InfoObjectName = iInfoObject.TechName
        Return True
    End Function

    ''' <summary>
    ''' True when iKey is a value of the characteristic; cInternal, cExternal and cText get its internal and
    ''' external key and its text (see CompleteValue).
    ''' </summary>
    Private Function KnownValue(ByVal iKey As String, ByVal iInternal As Boolean, ByVal iInfoObject As ISelInfoObject, _
                                ByRef cInternal As String, ByRef cExternal As String, ByRef cText As String) As Boolean
        If String.IsNullOrEmpty(iKey) Then
            Return False
        End If
        Dim lRow As SelRfcInfoObject = InfoObjectRow(iInfoObject.TechName)
        If lRow Is Nothing Then
            cInternal = iKey
            cExternal = iKey
            Return True
        End If
        If lRow.DataType = cDATE_TYPE Then
            Dim lDate As Date
            If Not ToDate(iKey, iInternal, lDate) Then
                Return False
            End If
            cInternal = SELConvert.ToAbap(lDate)
            cExternal = ToExternalDate(cInternal)
            cText = cExternal
            Return True
        End If
        Dim lKey As String = ToKeyCase(iKey, iInfoObject)
        For Each lValue As SelRfcValue In ReadValueRows(iInfoObject.TechName, False)
            If lValue.Key = lKey Then
                cInternal = lKey
                cExternal = lKey
                cText = TextOf(lValue.ShortText, lValue.MediumText, lValue.LongText, iInfoObject.TextType)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>A typed key in upper case, unless the characteristic allows lower case.</summary>
    Private Function ToKeyCase(ByVal iKey As String, ByVal iInfoObject As ISelInfoObject) As String
        If iKey Is Nothing OrElse iInfoObject.AllowLowerCase Then
            Return iKey
        End If
        Return iKey.ToUpperInvariant()
    End Function

    Private Shared Function ToDate(ByVal iText As String, ByVal iInternal As Boolean, ByRef cDay As Date) As Boolean
        Dim lFormats As String() = New String() {"yyyyMMdd"}
        If Not iInternal Then
            If Date.TryParseExact(iText.Trim(), Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, cDay) Then
                Return True
            End If
            lFormats = New String() {"yyyyMMdd", "yyyy-MM-dd"}
        End If
        Return Date.TryParseExact(iText.Trim(), lFormats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, cDay)
    End Function

    ''' <summary>The external form of an internal date (the culture's short date); "" for none.</summary>
    Private Shared Function ToExternalDate(ByVal iDate As String) As String
        If String.IsNullOrEmpty(iDate) Then
            Return ""
        End If
        Return SELConvert.ToDate(iDate).ToString("d", Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' The text of the given type, or the next one the value has (Short, Medium and Long in
    ''' turn from it); Standard and the others start at Medium.
    ''' </summary>
    Private Shared Function TextOf(ByVal iShort As String, ByVal iMedium As String, ByVal iLong As String, ByVal iTextType As SELTTextType) As String
        Dim lTexts As String()
        Select Case iTextType
            Case SELTTextType.ShortText
                lTexts = New String() {iShort, iMedium, iLong}
            Case SELTTextType.LongText
                lTexts = New String() {iLong, iMedium, iShort}
            Case Else
                lTexts = New String() {iMedium, iShort, iLong}
        End Select
        For Each lText As String In lTexts
            If Not String.IsNullOrEmpty(lText) Then
                Return lText
            End If
        Next
        Return Nothing
    End Function

    Private Shared Sub SetTexts(ByVal cValue As SelSelectionValue, ByVal iShort As String, ByVal iMedium As String, ByVal iLong As String, ByVal iTextType As SELTTextType)
        cValue.ShortText = iShort
        cValue.MediumText = iMedium
        cValue.LongText = iLong
        cValue.DisplayText = TextOf(iShort, iMedium, iLong, iTextType)
    End Sub

    Private Shared Function KeyOf(ByVal iInternal As String, ByVal iExternal As String) As String
        If String.IsNullOrEmpty(iInternal) Then
            Return iExternal
        End If
        Return iInternal
    End Function

    ''' <summary>
    ''' Selections on keys may use every operator; on texts (where the values have texts) equal
    ''' and patterns.
    ''' </summary>
    Private Shared Sub SetAllowedOperators(ByVal cAttribute As SelAttribute, ByVal iHasTexts As Boolean)
        Dim lKeyOperators As New SelAllowedOperators
        lKeyOperators.Equal = True
        lKeyOperators.NotEqual = True
        lKeyOperators.LessThan = True
        lKeyOperators.LessEqual = True
        lKeyOperators.GreaterThan = True
        lKeyOperators.GreaterEqual = True
        lKeyOperators.Between = True
        lKeyOperators.NotBetween = True
        lKeyOperators.ContainsPattern = True
        cAttribute.SetAllowedOperators(SELTPresFormat.SELTPresFormatKey, lKeyOperators)
        If iHasTexts Then
            Dim lTextOperators As New SelAllowedOperators
            lTextOperators.Equal = True
            lTextOperators.ContainsPattern = True
            cAttribute.SetAllowedOperators(SELTPresFormat.SELTPresFormatExt, lTextOperators)
        End If
    End Sub

    Private Shared Function ToPresentation(ByVal iPresentation As String) As SELTPresentation
        If String.IsNullOrEmpty(iPresentation) Then
            Return SELTPresentation.Default
        End If
        Return CType([Enum].Parse(GetType(SELTPresentation), iPresentation), SELTPresentation)
    End Function

    Private Shared Function ToTextType(ByVal iTextType As String) As SELTTextType
        Select Case iTextType
            Case "Short"
                Return SELTTextType.ShortText
            Case "Medium"
                Return SELTTextType.MediumText
            Case "Long"
                Return SELTTextType.LongText
            Case Else
                Return SELTTextType.Standard
        End Select
    End Function

    Private Shared Function ToReadModes(ByVal iReadModes As List(Of String)) As SELTReadMode()
        Dim lReadModes As New List(Of SELTReadMode)
        For Each lReadMode As String In iReadModes
            lReadModes.Add(CType([Enum].Parse(GetType(SELTReadMode), lReadMode), SELTReadMode))
        Next
        Return lReadModes.ToArray()
    End Function

    Private Shared Function ToHierarchy(ByVal iRow As SelRfcHierarchy) As SelHierarchy
        Dim lHierarchy As New SelHierarchy(iRow.TechName, iRow.Version)
        lHierarchy.DisplayText = iRow.Text
        lHierarchy.DateTo = iRow.DateTo
        lHierarchy.DateToExt = ToExternalDate(iRow.DateTo)
        lHierarchy.HierSID = iRow.Sid
        Return lHierarchy
    End Function

    ''' <summary>
    ''' A variable as the selectors list it. A selection option can hold ranges, so it is offered
    ''' where intervals are (INT).
    ''' </summary>
    Private Function ToVariable(ByVal iRow As SelRfcVariable) As SelVariable
        Dim lVariable As New SelVariable(iRow.TechName, iRow.TechName)
        Dim lInfoObject As SelRfcInfoObject = InfoObjectRow(iRow.InfoObject)
        lVariable.DisplayText = iRow.Text
        lVariable.LongText = iRow.Text
        lVariable.IsContextFree = iRow.ContextFree
        lVariable.IsDate = lInfoObject IsNot Nothing AndAlso lInfoObject.DataType = cDATE_TYPE
        lVariable.IsVersion = iRow.InfoObject = cVERSION_OBJECT
        Select Case iRow.Type
            Case "HierarchyNode"
                lVariable.VariableType = SELTVariableType.SELTVariableTypeHierarchyNode
            Case "Hierarchy"
                lVariable.VariableType = SELTVariableType.SELTVariableTypeHierarchies
            Case "Text"
                lVariable.VariableType = SELTVariableType.SELTVariableTypeTexts
            Case "Formula"
                lVariable.VariableType = SELTVariableType.SELTVariableTypeFormulas
            Case Else
                lVariable.VariableType = SELTVariableType.SELTVariableTypeFlatHierarchies
        End Select
        Select Case iRow.Selection
            Case "Multiple"
                lVariable.ParameterSelection = SELTParameterSelection.ALL
            Case "Interval", "SelectionOption"
                lVariable.ParameterSelection = SELTParameterSelection.INT
            Case Else
                lVariable.ParameterSelection = SELTParameterSelection.SVAR
        End Select
        Return lVariable
    End Function

    ''' <summary>
    ''' A value of a value variable as a selection of iInfoObject, with texts where its bounds are
    ''' values of the variable's info object.
    ''' </summary>
    Private Function ToSelectedValue(ByVal iRow As SelRfcVariableValue, ByVal iVariableInfoObject As String, ByVal iInfoObject As ISelInfoObject) As ISelFullSelectedValue
        Dim lValue As New SelSelectedValue
        lValue.ValueSign = iRow.Sign
        lValue.ValueOperator = iRow.Operator
        lValue.LowFlag = SELTLowHighFlag.Value
        SetLow(lValue, iRow.Low, Nothing)
        If Not String.IsNullOrEmpty(iRow.High) Then
            lValue.HighFlag = SELTLowHighFlag.Value
            SetHigh(lValue, iRow.High, Nothing)
        End If
        If Not IsPattern(iRow.Operator) Then
            CompleteValue(lValue, New SelInfoObject(iVariableInfoObject), False)
        End If
        lValue.InfoObjectName = iInfoObject.TechName
        Return lValue
    End Function

    Private Shared Sub SetLow(ByVal cValue As SelSelectedValue, ByVal iKey As String, ByVal iText As String)
        cValue.ValueLowInt = iKey
        cValue.ValueLowIntNC = iKey
        cValue.ValueLowExt = iKey
        cValue.ValueLowExtNC = iKey
        cValue.ValueLowText = iText
    End Sub

    Private Shared Sub SetHigh(ByVal cValue As SelSelectedValue, ByVal iKey As String, ByVal iText As String)
        cValue.ValueHighInt = iKey
        cValue.ValueHighIntNC = iKey
        cValue.ValueHighExt = iKey
        cValue.ValueHighExtNC = iKey
        cValue.ValueHighText = iText
    End Sub

    ''' <summary>
    ''' A personal value as the backend stores it: its own fields, and the keys, texts and
    ''' hierarchy of the selection it was made from.
    ''' </summary>
    Private Shared Function ToRfcPersonalValue(ByVal iValue As ISelPersonalValue) As SelRfcPersonalValue
        Dim lRow As New SelRfcPersonalValue
        lRow.Key = iValue.Key
        lRow.TechName = iValue.TechName
        lRow.DisplayText = iValue.DisplayText
        lRow.LowFlag = iValue.LowFlag.ToString()
        lRow.HighFlag = iValue.HighFlag.ToString()
        lRow.Operator = SELConvert.ToAbap(iValue.Operator)
        lRow.Sign = SELConvert.ToAbap(iValue.Sign)
        lRow.NodeIObjName = iValue.NodeIObjName
        lRow.LowExternalValueNC = iValue.LowExternalValueNC
        lRow.ValueSetId = iValue.ValueSetId
        lRow.ValueSetText = iValue.ValueSetText
        Dim lPersonalValue As SelPersonalValue = TryCast(iValue, SelPersonalValue)
        If lPersonalValue IsNot Nothing AndAlso lPersonalValue.SelectedValue IsNot Nothing Then
            With lPersonalValue.SelectedValue
                lRow.LowValue = .ValueLowInt
                lRow.LowExternalValue = .ValueLowExt
                lRow.LowText = .ValueLowText
                lRow.HighValue = .ValueHighInt
                lRow.HighExternalValue = .ValueHighExt
                lRow.HighText = .ValueHighText
                lRow.HierName = .HierName
                lRow.HierVersion = .HierVersion
                lRow.HierDateTo = .HierDateTo
            End With
        End If
        Return lRow
    End Function

    ''' <summary>
    ''' A stored personal value; except for a value set it carries the selection it stands for
    ''' (of iInfoObjectName), so that it converts back to it.
    ''' </summary>
    Private Shared Function ToPersonalValue(ByVal iRow As SelRfcPersonalValue, ByVal iInfoObjectName As String) As SelPersonalValue
        Dim lValue As New SelPersonalValue(iRow.Key)
        lValue.TechName = iRow.TechName
        lValue.DisplayText = iRow.DisplayText
        lValue.LowFlag = ToPersValFlag(iRow.LowFlag)
        lValue.HighFlag = ToPersValFlag(iRow.HighFlag)
        lValue.Operator = SELConvert.ToOperatorType(iRow.Operator)
        lValue.Sign = SELConvert.ToSignType(iRow.Sign)
        lValue.NodeIObjName = iRow.NodeIObjName
        lValue.LowExternalValueNC = iRow.LowExternalValueNC
        lValue.ValueSetId = iRow.ValueSetId
        lValue.ValueSetText = iRow.ValueSetText
        If lValue.LowFlag = SELTPersValFlag.ValueSet Then
            Return lValue
        End If

        Dim lSelected As New SelSelectedValue
        lSelected.InfoObjectName = iInfoObjectName
        lSelected.ValueSign = SELConvert.ToAbap(lValue.Sign)
        lSelected.ValueOperator = SELConvert.ToAbap(lValue.Operator)
        lSelected.LowFlag = ToLowHighFlag(lValue.LowFlag)
        SetLow(lSelected, iRow.LowValue, iRow.LowText)
        lSelected.ValueLowExt = iRow.LowExternalValue
        lSelected.ValueLowExtNC = iRow.LowExternalValueNC
        If Not String.IsNullOrEmpty(iRow.HighValue) OrElse Not String.IsNullOrEmpty(iRow.HighExternalValue) Then
            lSelected.HighFlag = ToLowHighFlag(lValue.HighFlag)
            SetHigh(lSelected, iRow.HighValue, iRow.HighText)
            lSelected.ValueHighExt = iRow.HighExternalValue
            lSelected.ValueHighExtNC = iRow.HighExternalValue
        End If
        lSelected.NodeIObjName = iRow.NodeIObjName
        If Not String.IsNullOrEmpty(iRow.HierName) Then
            lSelected.HierNameFlag = SELTLowHighFlag.Value
            lSelected.HierName = iRow.HierName
            lSelected.HierNameExt = iRow.HierName
        End If
        If Not String.IsNullOrEmpty(iRow.HierVersion) Then
            lSelected.HierVersionFlag = SELTLowHighFlag.Value
            lSelected.HierVersion = iRow.HierVersion
            lSelected.HierVersionExt = iRow.HierVersion
            lSelected.HierVersionText = iRow.HierVersion
        End If
        If Not String.IsNullOrEmpty(iRow.HierDateTo) Then
            lSelected.HierDateToFlag = SELTLowHighFlag.Value
            lSelected.HierDateTo = iRow.HierDateTo
            lSelected.HierDateToExt = ToExternalDate(iRow.HierDateTo)
            lSelected.HierDateToText = lSelected.HierDateToExt
        End If
        lValue.SelectedValue = lSelected
        Return lValue
    End Function

    Private Shared Function ToPersValFlag(ByVal iFlag As String) As SELTPersValFlag
        If String.IsNullOrEmpty(iFlag) Then
            Return SELTPersValFlag.Value
        End If
        Return CType([Enum].Parse(GetType(SELTPersValFlag), iFlag), SELTPersValFlag)
    End Function

    ''' <summary>The flag of a selection's low or high value for the kind of personal value.</summary>
    Private Shared Function ToLowHighFlag(ByVal iFlag As SELTPersValFlag) As SELTLowHighFlag
        Select Case iFlag
            Case SELTPersValFlag.Variable
                Return SELTLowHighFlag.Variable
            Case SELTPersValFlag.Compound
                Return SELTLowHighFlag.Compound
            Case Else
                Return SELTLowHighFlag.Value
        End Select
    End Function

    Private Shared Function FindValueSet(ByVal iRows As List(Of SelRfcPersonalValue), ByVal iValueSetId As String) As SelRfcPersonalValue
        If String.IsNullOrEmpty(iValueSetId) Then
            Return Nothing
        End If
        Return iRows.Find(Function(iRow As SelRfcPersonalValue) iRow.ValueSetId = iValueSetId)
    End Function

    ''' <summary>One more than the highest numeric value set id iRows hold; "1" for the first.</summary>
    Private Shared Function NewValueSetId(ByVal iRows As IEnumerable(Of SelRfcPersonalValue)) As String
        Dim lHighest As Integer = 0
        For Each lRow As SelRfcPersonalValue In iRows
            Dim lId As Integer
            If Integer.TryParse(lRow.ValueSetId, lId) AndAlso lId > lHighest Then
                lHighest = lId
            End If
        Next
        Return (lHighest + 1).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

End Class

''' <summary>
''' The backend value source for a characteristic selected in a hierarchy.
''' </summary>
Public Class SelHierMetaData
    Inherits SelGetMetaData

    Public Sub New(ByVal iRfc As SelRfcInterface)
        MyBase.New(iRfc)
    End Sub

End Class

''' <summary>
''' The backend value source of the values a temporary hierarchy can be joined to: the time
''' characteristics the backend serves. A temporary join reads the hierarchy valid at each
''' value of the chosen one. The list has single values only: no hierarchies, attributes,
''' variables or personal values.
''' </summary>
Public Class SelTempHierMetaData
    Inherits SelGetMetaData

    Public Sub New()
        MyBase.New(New SelRfcInterface)
    End Sub

    Public Overrides ReadOnly Property SupportsVariables() As SELTSupport
        Get
            Return SELTSupport.NotSupported
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHierNodes() As SELTSupport
        Get
            Return SELTSupport.NotSupported
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHistory() As SELTSupport
        Get
            Return SELTSupport.NotSupported
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHierHistory() As SELTSupport
        Get
            Return SELTSupport.NotSupported
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsContextFreeVariableConversion() As SELTSupport
        Get
            Return SELTSupport.NotSupported
        End Get
    End Property

    ''' <summary>Describes the list: one value of it may be chosen, by key and text.</summary>
    Public Overrides Function LoadInfoObject(ByVal iTechName As String, ByVal iInfoObject As ISelInfoObject) As SELTProcessResult
        Dim lInfoObject As SelInfoObject = TryCast(iInfoObject, SelInfoObject)
        If lInfoObject Is Nothing Then
            Return SELTProcessResult.OKNotAllLoaded
        End If
        lInfoObject.DisplayText = SELTexts.HierTemporaryJoin
        lInfoObject.ValueMultiplicity = SELTMultiplicity.Single
        lInfoObject.RangeMultiplicity = SELTMultiplicity.None
        lInfoObject.HierMultiplicity = SELTMultiplicity.None
        lInfoObject.AllowValues = True
        lInfoObject.AllowValueHelp = True
        lInfoObject.AllowDirectInput = True
        lInfoObject.AllowedTextTypes.MediumText = True
        lInfoObject.TextType = SELTTextType.MediumText
        lInfoObject.PresentationType = SELTPresentation.KeyAndText
        lInfoObject.MetaDataLoaded = True
        Return SELTProcessResult.OK
    End Function

    Public Overrides Function LoadHierarchies(ByVal iTechName As String, ByVal iHierarchies As ISelHierarchies) As SELTProcessResult
        Dim lHierarchies As SelHierarchies = TryCast(iHierarchies, SelHierarchies)
        If lHierarchies IsNot Nothing Then
            lHierarchies.Clear()
        End If
        Return SELTProcessResult.OK
    End Function

    Public Overrides Sub LoadVariables(ByVal iInfoObject As ISelInfoObject)
        mVariables = New SelVariables
    End Sub

    ''' <summary>One row per time characteristic (data type DATS): its name and text.</summary>
    Protected Overrides Function ReadValueRows(ByVal iInfoObjectName As String, ByVal iOnlyAuthorized As Boolean) As List(Of SelRfcValue)
        Dim lRows As New List(Of SelRfcValue)
        For Each lInfoObject As SelRfcInfoObject In mRfc.ReadInfoObjects()
            If lInfoObject.DataType = cDATE_TYPE Then
                Dim lRow As New SelRfcValue
                lRow.Key = lInfoObject.TechName
                lRow.ShortText = lInfoObject.Text
                lRow.MediumText = lInfoObject.Text
                lRow.LongText = lInfoObject.Text
                lRows.Add(lRow)
            End If
        Next
        Return lRows
    End Function

End Class
