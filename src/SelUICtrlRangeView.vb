' Shows a value filter as an operator combo box plus a low-value selector and a high-value
' selector, the latter visible only for range operators. Callers fill the combo with SetOperators,
' hand both selectors a context with SetContext, and load an existing filter with SetSelections,
' which splits one full selection into single-ended values for each selector and then picks the
' matching operator. Changing the combo's selection, by the user or by code, updates the high
' selector's visibility first and then raises OperatorChanged. SetContext reads the current
' operator, so calling it after SetOperators decides whether the low selector validates entries.
Imports com.sap.bi.et.selector.api

'''<summary>Control to display value ranges (supports between)</summary>
Friend Class SelUICtrlRangeView

#Region "Member declaration"


    ''' <summary>
    ''' Last applied display mode; ChangeDisplayMode compares against it to skip redundant
    ''' reformatting, and Init sets it to Default.
    ''' </summary>
    Private pDisplayMode As SelUIDisplayMode

    '''<summary>Event that is raised when operator whas been changed</summary>
    Friend Event OperatorChanged()

    Public Event SelectedRowsChanged()

#End Region


#Region "Public Sub "
    ''' -----------------------------------------------------------------------------
    ''' <summary>Sets current context to control</summary>
    ''' <param name="iContext">New Context</param>
    ''' -----------------------------------------------------------------------------
    Public Sub SetContext(ByVal iContext As ISelContext)
        pCtrlLowValSelector.SelectorContext = iContext
        pCtrlHighValSelector.SelectorContext = iContext
        ' Low-side validation depends on the operator selected at this moment: with no operator it
        ' is on, with the standard operator type it is off, and with any other type it is on.
        If Me.CurrentOperator Is Nothing Then
            pCtrlLowValSelector.ValidateUserEntries = True
        Else
            If CurrentOperator.OperatorType = SELTOperatorType.OPERATOR_OPERATOR_TYPE_STANDAD Then
                pCtrlLowValSelector.ValidateUserEntries = False
            Else
                pCtrlLowValSelector.ValidateUserEntries = True
            End If
        End If


        ' The high selector validates regardless of operator, since it only holds the upper bound
        ' of a range.
        pCtrlHighValSelector.ValidateUserEntries = True

        pCtrlLowValSelector.CheckAndAllowUserData = True
        pCtrlHighValSelector.CheckAndAllowUserData = True
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Sets given list of operators</summary>
    ''' <param name="iOperators">given operators</param>
    ''' -----------------------------------------------------------------------------
    Public Sub SetOperators(ByVal iOperators As SelUIOperators)
        Dim lOperator As SelUIOperator
        Me.cmbOperators.Items.Clear()
        For Each lOperator In iOperators
            ' Sign-type operators are left out of the combo, so a list made only of sign operators
            ' leaves it empty.
            If lOperator.OperatorType <> SELTOperatorType.OPERATOR_OPERATOR_TYPE_SIGN Then
                Me.cmbOperators.Items.Add(lOperator)
            End If
        Next
        ' After Clear the index is -1, so selecting the first item changes the selection and runs
        ' cmbOperators_SelectedIndexChanged, which updates the high selector and raises
        ' OperatorChanged.
        Me.cmbOperators.SelectedIndex = 0
        ' With a single operator there is nothing to choose, so the combo is disabled; two or more
        ' items keep it enabled.
        Me.cmbOperators.Enabled = Not (Me.cmbOperators.Items.Count = 1)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>change display format for specified member text</summary>
    ''' <param name="pMode">display mode</param>
    ''' <param name="iForceChange">changed control content will be forced for the change</param>
    ''' -----------------------------------------------------------------------------
    Public Sub ChangeDisplayMode(ByVal pMode As SelUIDisplayMode, Optional ByVal iForceChange As Boolean = False)

        ' Runs when the mode differs from the stored one or when forced; calling with the current
        ' mode and no force does nothing.
        If Not Me.pDisplayMode = pMode Or iForceChange Then

            pDisplayMode = pMode

            ' Both selectors get the same presentation so low and high bounds are always shown in
            ' one format.
            Dim lPresentation As SELTPresentation = SelUIUtil.ToPresentationType(pMode)

            pCtrlLowValSelector.ChangeDisplayFormat(lPresentation)
            pCtrlHighValSelector.ChangeDisplayFormat(lPresentation)

        End If

    End Sub

    ''' <summary>Sets current selections inside control</summary>
    ''' <param name="iSelections"></param>
    Public Sub SetSelections(ByVal iSelections As ISelFullSelectedValues)

        ' Nothing or an empty collection clears both sides; a collection with more than one entry
        ' matches neither branch and leaves the control unchanged.
        If iSelections Is Nothing OrElse iSelections.Count < 1 Then
            pCtrlHighValSelector.Selections.Clear()
            pCtrlLowValSelector.Selections.Clear()
        Else
            If iSelections.Count = 1 Then ' normal case, means filter has only one selection

                Dim lSideOfCells As ISelFullSelectedValues = New SelSelectedValues("dummy")
                Dim lHighSideOfCells As ISelFullSelectedValues = New SelSelectedValues("dummy") ' used only for between

                Dim lSelection As ISelFullSelectedValue = iSelections(0)
                Dim lNewCellLow As ISelFullSelectedValue = New SelSelectedValue

                ' Each selector works with single-ended values, so only the low-side fields of the
                ' full selection are copied into a fresh value for the low selector.
                lNewCellLow.LowFlag = lSelection.LowFlag

                lNewCellLow.ValueLowInt = lSelection.ValueLowInt
                lNewCellLow.ValueLowExt = lSelection.ValueLowExt

                lNewCellLow.ValueLowIntNC = lSelection.ValueLowIntNC
                lNewCellLow.ValueLowExtNC = lSelection.ValueLowExtNC

                lNewCellLow.ValueLowText = lSelection.ValueLowText
                lNewCellLow.HierName = lSelection.HierName

                lNewCellLow.ShiftLow = lSelection.ShiftLow
                lNewCellLow.InfoObjectName = lSelection.InfoObjectName

                lNewCellLow.IsNonConcatenatedMode = lSelection.IsNonConcatenatedMode

                ' Sign and operator are fixed on the copies because the range itself is carried by
                ' the combo's operator, not by the per-side values.
                lNewCellLow.ValueSign = "I" 'so far we don't know the sign from fullselection (but always include)
                lNewCellLow.ValueOperator = "EQ"

                lSideOfCells.Add(lNewCellLow)
                pCtrlLowValSelector.Selections = lSideOfCells

                ' For a between selection, for example 10 to 20, the low selector receives 10 and
                ' the high side's fields, here 20, are copied into the low-side fields of a second
                ' value for the high selector.
                If SELConvert.ToOperatorType(lSelection.ValueOperator) = SELTOperatorType.OPERATOR_OPERATOR_TYPE_BETWEEN Then
                    Dim lNewCellHigh As ISelFullSelectedValue = New SelSelectedValue

                    ' The high selector reads its value from the low-side fields, so every
                    ' high-side property is mapped onto its low-side counterpart.
                    lNewCellHigh.LowFlag = lSelection.HighFlag 'in Full selection, the flag for high is also low (flag)

                    lNewCellHigh.ValueLowInt = lSelection.ValueHighInt
                    lNewCellHigh.ValueLowExt = lSelection.ValueHighExt

                    lNewCellHigh.ValueLowIntNC = lSelection.ValueHighIntNC
                    lNewCellHigh.ValueLowExtNC = lSelection.ValueHighExtNC

                    lNewCellHigh.ValueLowText = lSelection.ValueHighText
                    lNewCellHigh.HierName = lSelection.HierName

                    lNewCellHigh.ShiftLow = lSelection.ShiftHigh
                    lNewCellHigh.InfoObjectName = lSelection.InfoObjectName

                    lNewCellHigh.IsNonConcatenatedMode = lSelection.IsNonConcatenatedMode

                    lNewCellHigh.ValueSign = "I" 'so far we don't know the sign from fullselection (but always include)
                    lNewCellHigh.ValueOperator = "EQ" 'default 

                    lHighSideOfCells.Add(lNewCellHigh)
                    Me.pCtrlHighValSelector.Selections = lHighSideOfCells

                End If

                ' set operator visual
                Dim lOperatorType As SELTOperatorType = SELConvert.ToOperatorType(lSelection.ValueOperator)
                Dim lOperator As SelUIOperator

                ' The first combo entry whose type matches is selected; when no entry matches, the
                ' current operator stays as it is.
                For Each lOperator In Me.cmbOperators.Items
                    If lOperator.OperatorType = lOperatorType Then
                        Me.cmbOperators.SelectedItem = lOperator
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub


#End Region

#Region "Public properties"

    ''' <summary>selected operator</summary>
    Friend Property CurrentOperator() As SelUIOperator
        Get
            ' Returns Nothing when the combo has no selected item, which SetContext treats as the
            ' validating case.
            Return CType(Me.cmbOperators.SelectedItem, SelUIOperator)
        End Get
        Set(ByVal value As SelUIOperator)
            ' Assigning a different item runs the combo's change handler, so the high selector's
            ' visibility follows and OperatorChanged is raised.
            cmbOperators.SelectedItem = value
        End Set
    End Property

    '''<remarks name="LowValueSelections">selected low values</remarks>
    Friend ReadOnly Property LowValueSelections() As ISelFullSelectedValues
        Get
            ' For a filter loaded through SetSelections this holds the single low-bound value
            ' built there.
            Return pCtrlLowValSelector.Selections
        End Get
    End Property


    '''<remarks name="HighValueSelections">selected high values</remarks>
    Friend ReadOnly Property HighValueSelections() As ISelFullSelectedValues
        Get
            ' Empty whenever the current operator is neither between nor sign, because
            ' ChangeOperatorView clears it on those switches.
            Return pCtrlHighValSelector.Selections
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' -----------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        ' Init and InitNonMDFlags use the designer-created selectors, so they must follow
        ' InitializeComponent.
        Init()

        InitNonMDFlags()

    End Sub
#End Region

#Region "Private Sub "

    ''' -----------------------------------------------------------------------------
    ''' <summary>Initialize</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub Init()
        Me.pDisplayMode = SelUIDisplayMode.Default
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Switches on non exising master data re-selection, if user wanted
    ''' SelUIDialog.IsNonExisitngMasterDataValuesSupported is read and maped to 
    ''' each control GUI setting which attribute
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub InitNonMDFlags()
        ' Both selectors take the same dialog-wide setting, so the low and high bounds behave
        ' alike for values absent from master data.
        Me.pCtrlLowValSelector.IsNonExisitngMasterDataValuesSupported = SelUIDialog.IsNonExisitngMasterDataValuesSupported
        Me.pCtrlHighValSelector.IsNonExisitngMasterDataValuesSupported = SelUIDialog.IsNonExisitngMasterDataValuesSupported
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Changes View in Row cell</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub ChangeOperatorView()
        ' Between and sign operators need an upper bound and show the high selector; every other
        ' operator hides it.
        Select Case CType(Me.cmbOperators.SelectedItem, SelUIOperator).OperatorType
            Case SELTOperatorType.OPERATOR_OPERATOR_TYPE_BETWEEN
                Me.pCtrlHighValSelector.Visible = True
            Case SELTOperatorType.OPERATOR_OPERATOR_TYPE_SIGN
                Me.pCtrlHighValSelector.Visible = True
            Case Else
                Me.pCtrlHighValSelector.Visible = False
                ' Clearing the hidden side stops a stale upper bound from an earlier range
                ' operator showing up in HighValueSelections.
                Me.pCtrlHighValSelector.Selections.Clear()
        End Select

    End Sub

#End Region

#Region "Event Handling"

    ''' -----------------------------------------------------------------------------
    ''' <summary>raise the event when operator has been chaged</summary>
    ''' <param name="sender"></param><param name="e"></param>
    ''' -----------------------------------------------------------------------------
    Private Sub cmbOperators_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbOperators.SelectedIndexChanged
        ' The view is updated before the event is raised so listeners already see the new
        ' visibility and any cleared high values.
        ChangeOperatorView()
        RaiseEvent OperatorChanged()
    End Sub
#End Region

End Class
