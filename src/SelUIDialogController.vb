' Holds the state behind a selection dialog for one selector context and applies the user's edits
' to it. The constructor reads the context's selection object once to decide multi-selection, the
' available tools, the starting tool, expansion, exclusion and display mode, in that order. The
' public edit methods change the selection and then raise SelectionChanged so a listening view can
' redraw. History, variables and favourites are read and written through either the context's
' value source or SelUIUtil.DefaultValueSource, chosen by the support level the value source
' reports.
Imports com.sap.bi.et.selector.api

Friend Class SelUIDialogController

    'persistant data
    Private mContext As ISelContext
    ''' <summary>
    ''' Built once in CreateTools; tools appear here in the order they were added there.
    ''' </summary>
    Private mTools As SelUITools
    ''' <summary>
    ''' Set directly by SelectCurrentTool without an event, and through the CurrentTool setter with
    ''' CurrentToolChanged.
    ''' </summary>
    Private mCurrentTool As SelUITool
    ''' <summary>
    ''' Nothing until the first non-empty AddToSelection; a replacing AddToSelection and
    ''' MoveSelectionItem swap the whole collection object instead of editing it.
    ''' </summary>
    Private mSelection As SelUISelection
    Private mInitiallyExpanded As Boolean
    Private mCanToggleExpanded As Boolean
    Private mAllowMultiSelection As Boolean
    Private mAllowExclude As Boolean
    Private mDisplayMode As SelUIDisplayMode
    ''' <summary>
    ''' Never set during construction, so it holds the enum's default value until a caller assigns
    ''' it.
    ''' </summary>
    Private mDisplayTextType As SELTTextType

    'events
    Public Event CurrentToolChanged()
    ''' <summary>
    ''' ClearSelection and SelectVariableOffset raise this even when nothing actually changed.
    ''' </summary>
    Public Event SelectionChanged()
    Public Event FavoritesAdded()

    ''' <summary>
    ''' All derived settings are computed here from the context and are not recomputed later.
    ''' </summary>
    Public Sub New(ByVal pContext As ISelContext)
        mContext = pContext
        CreateFromContext()
    End Sub

    Public ReadOnly Property Context() As ISelContext
        Get
            Return mContext
        End Get
    End Property

    Public ReadOnly Property Tools() As SelUITools
        Get
            Return mTools
        End Get
    End Property

    Public Property CurrentTool() As SelUITool
        Get
            Return mCurrentTool
        End Get
        Set(ByVal Value As SelUITool)
            ' Assigning the current tool again is a no-op, and SetCurrentTool ignores foreign
            ' tools, so CurrentToolChanged fires only on a real switch.
            If Value IsNot mCurrentTool Then
                SetCurrentTool(Value)
            End If
        End Set
    End Property

    Public ReadOnly Property Selection() As SelUISelection
        Get
            Return mSelection
        End Get
    End Property

    Public ReadOnly Property AllowMultiSelection() As Boolean
        Get
            Return mAllowMultiSelection
        End Get
    End Property

    Public ReadOnly Property AllowExclude() As Boolean
        Get
            Return mAllowExclude
        End Get
    End Property
    ''' <summary>
    ''' The setters of DisplayMode and DisplayTextType raise no event, so a view must reread them
    ''' after changing them.
    ''' </summary>
    Public Property DisplayMode() As SelUIDisplayMode
        Get
            Return mDisplayMode
        End Get
        Set(ByVal Value As SelUIDisplayMode)
            mDisplayMode = Value
        End Set
    End Property
    Public Property DisplayTextType() As SELTTextType
        Get
            Return mDisplayTextType
        End Get
        Set(ByVal Value As SELTTextType)
            mDisplayTextType = Value
        End Set
    End Property
    ''' <summary>
    ''' A Nothing or empty argument changes nothing and raises no event. With no selection yet, or
    ''' when replacing, the argument object itself becomes the selection, so caller and controller
    ''' share one collection; otherwise its items are appended one by one.
    ''' </summary>
    Public Sub AddToSelection(ByVal pSelection As SelUISelection, Optional ByVal pReplaceExisting As Boolean = False)
        If pSelection IsNot Nothing Then
            ' Count is converted to Boolean, so any non-zero count passes.
            If pSelection.Count Then
                If mSelection Is Nothing Or pReplaceExisting Then
                    mSelection = pSelection
                Else
                    For Each lItem As SelUISelectionItem In pSelection
                        mSelection.Add(lItem)
                    Next
                End If
                RaiseEvent SelectionChanged()
            End If
        End If
    End Sub

    Public Sub ClearSelection()
        If mSelection IsNot Nothing Then mSelection.Clear()
        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' Items are removed by reference; the event fires for any non-empty argument, whether or not
    ''' its items were found in the selection.
    ''' </summary>
    Public Sub RemoveFromSelection(ByVal pSelectedItems As SelUISelection)
        If pSelectedItems IsNot Nothing Then
            If pSelectedItems.Count Then
                For Each lItem As SelUISelectionItem In pSelectedItems
                    mSelection.Remove(lItem)
                Next
                RaiseEvent SelectionChanged()
            End If
        End If
    End Sub

    Public Sub IncludeExcludeSelectionItems(ByVal pSelectionItems As SelUISelection, ByVal pExclude As Boolean)
        If pSelectionItems IsNot Nothing Then
            If pSelectionItems.Count Then
                For Each lItem As ISelUISelectionItem In pSelectionItems
                    ' The item's flag and the sign of the value in its Tag are set together so the
                    ' displayed state and the stored value agree; a Tag that is not an
                    ' ISelFullSelectedValue makes the cast throw.
                    lItem.IsExcluded = pExclude
                    Dim lSignType As SELTSignType
                    If pExclude Then
                        lSignType = SELTSignType.Excluding
                    Else
                        lSignType = SELTSignType.Including
                    End If
                    CType(lItem.Tag, ISelFullSelectedValue).ValueSign = SELConvert.ToAbap(lSignType)
                Next
                RaiseEvent SelectionChanged()
            End If
        End If
    End Sub

    Public ReadOnly Property InitiallyExpanded() As Boolean
        Get
            Return mInitiallyExpanded
        End Get
    End Property

    Public ReadOnly Property CanToggleExpanded() As Boolean
        Get
            Return mCanToggleExpanded
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the selection object disallows variables or the value source reports no
    ''' support. A source reporting Only is used itself; any other level uses the default source.
    ''' Variables are loaded once per source and reused on later calls.
    ''' </summary>
    Public Function UpdateVariablesIfNeeded() As ISelVariables
        With mContext
            If Not .SelectionObject.AllowVariables Or .ValueSource.SupportsVariables = SELTSupport.No Then
                Return Nothing
            End If
            Dim lVs As ISelGetMetaData
            If .ValueSource.SupportsVariables = SELTSupport.Only Then
                lVs = .ValueSource
            Else
                lVs = SelUIUtil.DefaultValueSource 'when VS does not support varaibles the default VS needs to support it
            End If
            If lVs.Variables Is Nothing Then
                lVs.LoadVariables(.SelectionObject)
            End If
            Return lVs.Variables
        End With
    End Function

    ''' <summary>
    ''' Moves each selected value to the front of the history, then saves it. Example: history
    ''' k1,k2,k3 and a selection with keys k3 then k4 gives k3,k1,k2 and then k4,k3,k1,k2, so the
    ''' last selected item ends first. Any exception while loading, converting or saving is caught
    ''' and only reported to the user.
    ''' </summary>
    Public Sub UpdateHistory(ByVal pSelection As SelUISelection)

        With mContext
            ' Same gate and source choice as UpdateVariablesIfNeeded, applied to history support.
            If Not .SelectionObject.AllowHistory Or .ValueSource.SupportsHistory = SELTSupport.No Then
                Exit Sub
            End If
            Dim lVs As ISelGetMetaData
            If .ValueSource.SupportsHistory = SELTSupport.Only Then
                lVs = .ValueSource
            Else
                lVs = SelUIUtil.DefaultValueSource
            End If
            Try

                ' History is loaded lazily with the history filter conditions built from this
                ' context.
                If lVs.History Is Nothing Then
                    lVs.LoadHistory(.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, mContext), False)
                End If

                Dim lValue As ISelPersonalValue

                For Each lItem As SelUISelectionItem In pSelection

                    Dim lFullValue As ISelFullSelectedValue = CType(lItem.Tag, ISelFullSelectedValue)

                    ' The context's execution mode is assigned to SELConvert before each
                    ' conversion.
                    SELConvert.executionMode = Me.Context.ExecutionMode
                    lValue = SELConvert.ToPersonalValue(lFullValue, Me.Context.SelectionObject.IsCompoundCharacteristic)

                    ' Items that give no personal value are skipped.
                    If lValue IsNot Nothing Then
                        If Not lVs.History.Contains(lValue.Key) Then
                            lVs.History.Insert(0, lValue)
                        Else
                            ' Removing before reinserting keeps each key once in the history while
                            ' moving it to the front.
                            lVs.History.Remove(lValue.Key)
                            lVs.History.Insert(0, lValue)
                        End If
                    End If
                Next

                ' For a compound characteristic without concatenated values, saving is skipped in
                ' RFCDisplay execution mode; the history in memory is still reordered.
                If .SelectionObject.IsCompoundCharacteristic And Not .SelectionObject.UseConcatenatedValue Then
                    If .ExecutionMode <> SELTExecutionMode.RFCDisplay Then
                        lVs.SaveHistory(.SelectionObject)
                    End If
                Else

                    lVs.SaveHistory(.SelectionObject)

                End If

            Catch ex As Exception
                SELErrorHandler.ShowInformation("There were some problems in saving to history")
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Same update as the overload above for values already in personal-value form. Here loading
    ''' and reordering run outside the Try, so only failures while saving are caught and reported.
    ''' </summary>
    Public Sub UpdateHistory(ByVal pValueSets As ISelPersonalValues)
        Dim lPV As ISelPersonalValue
        With mContext
            If Not .SelectionObject.AllowHistory Or .ValueSource.SupportsHistory = SELTSupport.No Then
                Exit Sub
            End If
            Dim lVs As ISelGetMetaData
            If .ValueSource.SupportsHistory = SELTSupport.Only Then
                lVs = .ValueSource
            Else
                lVs = SelUIUtil.DefaultValueSource
            End If
            If lVs.History Is Nothing Then
                lVs.LoadHistory(.SelectionObject, SelUIUtil.GetFilterConditions(SelUIToolType.History, mContext), False)
            End If
            For Each lPV In pValueSets
                If Not lVs.History.Contains(lPV.Key) Then
                    lVs.History.Insert(0, lPV)
                Else
                    lVs.History.Remove(lPV.Key)
                    lVs.History.Insert(0, lPV)
                End If
            Next
            Try
                If .SelectionObject.IsCompoundCharacteristic And Not .SelectionObject.UseConcatenatedValue Then
                    If .ExecutionMode <> SELTExecutionMode.RFCDisplay Then
                        lVs.SaveHistory(.SelectionObject)
                    End If
                Else
                    lVs.SaveHistory(.SelectionObject)
                End If
            Catch ex As Exception
                SELErrorHandler.ShowInformation("There were some problems in saving to history")
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the selection in a new collection with the item at its target index; the item is
    ''' matched by reference.
    ''' </summary>
    Public Sub MoveSelectionItem(ByVal pSelItem As ISelUISelectionItem, ByVal pMove As SelUIItemMove, Optional ByVal iNoOfPositions As Integer = 1)
        Dim tItemIncludingThisOne As New SelUISelection
        Const tFirstPos As Integer = 0
        Dim tLastPos As Integer = mSelection.Count - 1
        Dim tCursorPos As Integer
        For tCursorPos = tFirstPos To tLastPos
            Dim currentItem As ISelUISelectionItem = mSelection.Item(tCursorPos)
            If currentItem Is pSelItem Then
                Exit For
            End If
        Next
        Dim tCurrentPosition As Integer = tCursorPos
        ' After a loop without Exit For the counter equals tLastPos + 1, so a larger position
        ' means the item was not found; an empty selection ends here too.
        If tCurrentPosition > tLastPos Then
            Exit Sub
        End If
        Dim tNewPosition As Integer
        Select Case pMove
            Case SelUIItemMove.Up
                ' Up and Down move by iNoOfPositions; results outside the list are clamped below,
                ' so moving the first item up leaves it in place.
                tNewPosition = tCurrentPosition - iNoOfPositions
            Case SelUIItemMove.Down
                tNewPosition = tCurrentPosition + iNoOfPositions
            Case SelUIItemMove.Top
                tNewPosition = tFirstPos
            Case SelUIItemMove.Bottom
                tNewPosition = tLastPos
        End Select
        If tNewPosition < tFirstPos Then
            tNewPosition = tFirstPos
        End If
        If tNewPosition > tLastPos Then
            tNewPosition = tLastPos
        End If
        ' Copies every other item in order and inserts the moved item as soon as the new list
        ' holds tNewPosition items. The check before the add handles position 0, the one after
        ' handles later positions. Example: A,B,C with A moved down one gives target 1; B is
        ' copied, count becomes 1, A is inserted, then C, giving B,A,C.
        For tCursorPos = tFirstPos To tLastPos
            Dim currentItem As ISelUISelectionItem = mSelection.Item(tCursorPos)
            If Not currentItem Is pSelItem Then
                If tItemIncludingThisOne.Count = tNewPosition Then
                    tItemIncludingThisOne.Add(pSelItem)
                End If
                tItemIncludingThisOne.Add(currentItem)
                If tItemIncludingThisOne.Count = tNewPosition Then
                    tItemIncludingThisOne.Add(pSelItem)
                End If
            End If
        Next
        ' A one-item selection leaves the new list empty, so nothing is replaced and no event is
        ' raised.
        If tItemIncludingThisOne.Count > 0 Then
            ' Replacing the field means a collection obtained earlier from Selection keeps the old
            ' order.
            mSelection = tItemIncludingThisOne
            RaiseEvent SelectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' Opens an offset dialog for the low end, the high end or both, depending on which ends are
    ''' flagged as variable selections, and edits the shifts in the item's Tag in place.
    ''' </summary>
    Friend Sub SelectVariableOffset(ByVal pSelItem As ISelUISelectionItem)
        Dim lSelValue As ISelFullSelectedValue = pSelItem.Tag
        If lSelValue.LowFlag = SELTLowHighFlag.VariablesSelection AndAlso lSelValue.HighFlag = SELTLowHighFlag.VariablesSelection Then
            SelectLowOffSet(lSelValue)
            SelectHighOffSet(lSelValue)
        ElseIf lSelValue.LowFlag = SELTLowHighFlag.VariablesSelection Then
            SelectLowOffSet(lSelValue)
        ElseIf lSelValue.HighFlag = SELTLowHighFlag.VariablesSelection Then
            SelectHighOffSet(lSelValue)
        End If
        ' VB string comparison treats Nothing as equal to an empty string, so the offset is marked
        ' when at least one shift is non-empty, whether or not a dialog was confirmed.
        If Not (lSelValue.ShiftLow = "" AndAlso lSelValue.ShiftHigh = "") Then
            pSelItem.HasOffset = True
            SelUIUtil.GetOffsetText(pSelItem, Me.Context.SelectionObject.UseConcatenatedValue, Me.Context.SelectionObject.IsCompoundCharacteristic)
        End If
        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' A non-numeric shift is reset to zero before the integer conversion that supplies the
    ''' dialog's start value; the shift is overwritten only on OK, and the dialog is disposed either
    ''' way.
    ''' </summary>
    Private Sub SelectLowOffSet(ByVal iSelValue As ISelFullSelectedValue)
        If Not iSelValue.ShiftLow Is Nothing AndAlso Not IsNumeric(iSelValue.ShiftLow) Then iSelValue.ShiftLow = "0"
        Dim lDlg As New SelUIFormVariableOffset(iSelValue.ValueLowExt, iSelValue.ValueLowText, CType(iSelValue.ShiftLow, Integer))
        If lDlg.ShowDialog = DialogResult.OK Then
            iSelValue.ShiftLow = lDlg.OffsetValue
        End If
        lDlg.Dispose()
    End Sub

    ''' <summary>
    ''' Same steps as SelectLowOffSet, for the high value and its shift.
    ''' </summary>
    Private Sub SelectHighOffSet(ByVal iSelValue As ISelFullSelectedValue)
        If Not iSelValue.ShiftHigh Is Nothing AndAlso Not IsNumeric(iSelValue.ShiftHigh) Then iSelValue.ShiftHigh = "0"
        Dim lDlg As New SelUIFormVariableOffset(iSelValue.ValueHighExt, iSelValue.ValueHighText, CType(iSelValue.ShiftHigh, Integer))
        If lDlg.ShowDialog = DialogResult.OK Then
            iSelValue.ShiftHigh = lDlg.OffsetValue

        End If
        lDlg.Dispose()
    End Sub
    ''' <summary>
    ''' Reloads favourites from the value source on every call and maps them to id and text pairs.
    ''' </summary>
    Public Function GetFavoritesList() As SelUIKeyTextValueList
        mContext.ValueSource.LoadFavourites(mContext.SelectionObject, Nothing, "U")
        Return CreateFavoritesList(mContext.ValueSource.Favourites)
    End Function

    ''' <summary>
    ''' Does nothing when either argument is Nothing; the result's key and text become the id and
    ''' text of the saved value set.
    ''' </summary>
    Public Sub SaveSelectionAsFavorite(ByVal pSelection As SelUISelection, ByVal pResult As SelUISaveSelectionResult)
        If pSelection Is Nothing Or pResult Is Nothing Then Exit Sub
        Dim lSelValues As New SelPersonalValues("dummy") 'all properties other than valueset $it.ValueSetId, $it.ValueSetText will be reset while saving this favorite values
        For Each lItem As ISelUISelectionItem In pSelection
            Dim ltargetSel As ISelPersonalValue = SELConvert.ToPersonalValue(CType(lItem.Tag, ISelFullSelectedValue), Me.Context.SelectionObject.IsCompoundCharacteristic)
            ' Duplicate keys within one save are kept only once, the first occurrence winning.
            ' An item that gives no personal value is left out, as UpdateHistory does.
            If ltargetSel IsNot Nothing AndAlso Not lSelValues.Contains(ltargetSel.Key) Then
                lSelValues.Add(ltargetSel)
            End If
        Next
        mContext.ValueSource.SaveUserFavourites(mContext.SelectionObject, lSelValues, pResult.Value.Key, pResult.Value.Text)
        ' Only a favourites collection already loaded is flagged with ValidValues = False and
        ' announced with FavoritesAdded; without one no event fires.
        If Not mContext.ValueSource.Favourites Is Nothing Then
            mContext.ValueSource.Favourites.ValidValues = False
            RaiseEvent FavoritesAdded()
        End If
    End Sub

    ''' <summary>
    ''' Private, so code outside the class can only create an instance from a context.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' mAllowMultiSelection must be set first because CreateTools and InitExpanded read it;
    ''' CreateTools also picks the starting tool.
    ''' </summary>
    Private Sub CreateFromContext()
        With mContext.SelectionObject
            ' Multi-selection is allowed when any of the value, range or hierarchy multiplicities
            ' is Multiple.
            mAllowMultiSelection = .ValueMultiplicity = SELTMultiplicity.Multiple Or .RangeMultiplicity = SELTMultiplicity.Multiple _
                Or .HierMultiplicity = SELTMultiplicity.Multiple
        End With
        CreateTools()
        InitExpanded()
        InitExclude()
        InitDisplayMode()
    End Sub

    Private Sub CreateTools()

        mTools = New SelUITools

        If mContext.SelectionObject.AllowHistory Then
            mTools.Add(New SelUITool(SelUIToolType.History, SELTexts.History))
        End If

        ' Favourites need both the selection object's permission and multi-selection, and are
        ' withheld for a compound characteristic that does not use concatenated values.
        If mContext.SelectionObject.AllowFavourites And mAllowMultiSelection Then
            Dim lAllowFavorites As Boolean = True
            If mContext.SelectionObject.IsCompoundCharacteristic AndAlso Not mContext.SelectionObject.UseConcatenatedValue Then
                lAllowFavorites = False
            End If
            If lAllowFavorites Then mTools.Add(New SelUITool(SelUIToolType.Favorites, SELTexts.Favourites))
        End If

        If (mContext.SelectionObject.ValueMultiplicity > 0 Or mContext.SelectionObject.HierMultiplicity > 0) _
            AndAlso mContext.SelectionObject.AllowValues Then
            mTools.Add(New SelUITool(SelUIToolType.SingleValues, SELTexts.SingleValues))
        End If

        ' Ranges are offered without checking AllowValues, unlike single values.
        If mContext.SelectionObject.RangeMultiplicity > 0 Then
            mTools.Add(New SelUITool(SelUIToolType.ValueRanges, SELTexts.Range))
        End If

        If mContext.SelectionObject.AllowVariables Then
            mTools.Add(New SelUITool(SelUIToolType.Variables, SELTexts.Variables))
        End If

        ' Runs last so the starting tool is looked up among the tools just added.
        SelectCurrentTool(mContext.SelectionObject.StartMode)
    End Sub

    ''' <summary>
    ''' Sets mCurrentTool directly without raising CurrentToolChanged. Fallbacks chain History and
    ''' Favorites to Selection and Selection to Standard; Standard never recurses, so the chain
    ''' always ends.
    ''' </summary>
    Friend Sub SelectCurrentTool(ByVal iStartMode As SELTStartMode)
        Select Case iStartMode
            Case SELTStartMode.History
                If mContext.SelectionObject.AllowHistory Then
                    mCurrentTool = mTools.Item(SelUIToolType.History)
                Else
                    SelectCurrentTool(SELTStartMode.Selection)
                End If
            Case SELTStartMode.Favorites
                ' CreateTools adds no favourites tool for a compound characteristic without
                ' concatenated values, so only a tool that was added is taken.
                If mTools.Item(SelUIToolType.Favorites) IsNot Nothing Then
                    mCurrentTool = mTools.Item(SelUIToolType.Favorites)
                Else
                    SelectCurrentTool(SELTStartMode.Selection)
                End If
            Case SELTStartMode.Selection
                ' The first match wins: history unless IsActiveANA_DFT_SEL_SCR_SV is active, then
                ' single values, then ranges, which here also require AllowValues.
                If mContext.SelectionObject.AllowHistory And Not SelUIUtil.IsActiveANA_DFT_SEL_SCR_SV Then
                    mCurrentTool = mTools.Item(SelUIToolType.History)
                ElseIf (mContext.SelectionObject.ValueMultiplicity > 0 OrElse mContext.SelectionObject.HierMultiplicity > 0) _
                    AndAlso mContext.SelectionObject.AllowValues Then
                    mCurrentTool = mTools.Item(SelUIToolType.SingleValues)
                ElseIf mContext.SelectionObject.RangeMultiplicity > 0 AndAlso mContext.SelectionObject.AllowValues Then
                    mCurrentTool = mTools.Item(SelUIToolType.ValueRanges)
                Else
                    SelectCurrentTool(SELTStartMode.Standard)
                End If
                ' A lookup that found no tool falls back to the Standard choice.
                If mCurrentTool Is Nothing Then
                    SelectCurrentTool(SELTStartMode.Standard)
                End If
            Case Else   'includes SELTStartMode.Standard
                ' Any exception while choosing is caught and the default tool is used instead.
                Try
                    If SelUIUtil.IsActiveANA_DFT_SEL_SCR_SV Then
                        If mTools.Item(SelUIToolType.SingleValues) IsNot Nothing Then
                            mCurrentTool = mTools.Item(SelUIToolType.SingleValues)
                        Else
                            mCurrentTool = mTools.Item(1) 'this is the default
                        End If
                    Else
                        mCurrentTool = mTools.Item(1) 'this is the default
                    End If
                Catch ex As Exception
                    mCurrentTool = mTools.Item(1) 'this is the default
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Member display starts expanded and cannot be toggled; otherwise the dialog starts collapsed
    ''' and may be toggled only with multi-selection.
    ''' </summary>
    Private Sub InitExpanded()
        If mContext.SelectorType = SELTSelectorType.MemberDisplay Then
            'placeholder: use growing mode in the dialog
            mInitiallyExpanded = True
            mCanToggleExpanded = False
        ElseIf mAllowMultiSelection Then
            mInitiallyExpanded = False
            mCanToggleExpanded = Not mInitiallyExpanded
        Else
            mInitiallyExpanded = False
            mCanToggleExpanded = False
        End If
    End Sub

    Private Sub InitExclude()
        mAllowExclude = mContext.SelectionObject.AllowExcludeOption
    End Sub

    ''' <summary>
    ''' Priority is the user's presentation type, then the context display format, then the
    ''' attribute's own presentation type. The mode can still end as Default.
    ''' </summary>
    Private Sub InitDisplayMode()
        mDisplayMode = SelUIUtil.ToUIDisplayMode(mContext.SelectionObject.UserSetPresentationType)
        If mDisplayMode = SelUIDisplayMode.Default Then mDisplayMode = SelUIUtil.ToUIDisplayMode(mContext.DisplayFormat)
        If mDisplayMode = SelUIDisplayMode.Default Then mDisplayMode = SelUIUtil.ToUIDisplayMode(mContext.SelectionObject.PresentationType)
    End Sub

    ''' <summary>
    ''' A tool not contained in Tools is ignored silently and raises no event.
    ''' </summary>
    Private Sub SetCurrentTool(ByVal pTool As SelUITool)
        If mTools.Contains(pTool) Then
            mCurrentTool = pTool
            RaiseEvent CurrentToolChanged()
        End If
    End Sub


    ''' <summary>
    ''' Returns an empty list rather than Nothing when no favourites are loaded.
    ''' </summary>
    Private Function CreateFavoritesList(ByVal pFavorites As ISelPersonalValues) As SelUIKeyTextValueList
        Dim lList As New SelUIKeyTextValueList
        If pFavorites Is Nothing Then Return lList
        For Each lPV As ISelPersonalValue In pFavorites
            lList.Add(New SelUIKeyTextValue(lPV.ValueSetId, lPV.ValueSetText))
        Next
        Return lList
    End Function

End Class
