' Runs a modal dialog for saving the current selection as a favorite, either under a new name or
' over an existing favorite picked from a list. Run clears the previous result, sets the captions,
' fills the list, wires up help and tab order, then blocks in ShowDialog. The radio buttons decide
' which input is enabled, and the OK button is enabled only while the active input has non-blank
' text. mResult is the only state the handlers share: OK fills it, and Cancel or closing the
' window leaves it Nothing, which is what Run returns.
Imports com.sap.bi.et.selector.api

Partial Friend Class SelUIFormSaveSelection
#Region "Field Members"
    'instance member for SaveSelection data
    Private mResult As SelUISaveSelectionResult
#End Region

#Region "Methods"
    ''' <summary>
    ''' Shows the dialog and returns selected favorite
    ''' </summary>
    ''' <param name="pFavorites">List of valid favorites</param>
    Public Function Run(ByVal pFavorites As SelUIKeyTextValueList) As SelUISaveSelectionResult
        ' Clearing the result here means a reused form instance never returns the outcome of an
        ' earlier run when the user cancels.
        mResult = Nothing

        InitTexts()

        Init(pFavorites)

        InitHelp()

        InitTabOrder()

        Me.ShowDialog()
        Return mResult
    End Function

#Region "private methods"

    Private Sub InitHelp()
        ' Points the help provider at the selector help file and opens it at the index when help
        ' is requested on this form.
        hlpSaveSelection.HelpNamespace = SELHelp.GetHelpForSelectorForm()
        hlpSaveSelection.SetHelpNavigator(Me, HelpNavigator.Index)
    End Sub

    Private Sub InitTexts()
        Me.Text = SELTexts.SaveFavoritesWindowTitle
        Me.lblName.Text = SELTexts.Name
        Me.rdbNew.Text = SELTexts.SaveAsNewFavorite
        Me.rdbOverwrite.Text = SELTexts.OverwriteFavorite
        Me.btnCancel.Text = SELTexts.Cancel
        Me.btnOK.Text = SELTexts.Ok
        Me.ttSaveSelection.SetToolTip(Me.btnOK, SELTexts.OkToolTip)
        Me.ttSaveSelection.SetToolTip(Me.btnCancel, SELTexts.CancelToolTip)
    End Sub

    Private Sub Init(ByVal pFavorites As SelUIKeyTextValueList)

        Me.cbxFavorites.Items.Clear()
        ' New is always the starting mode, even when favorites exist.
        Me.rdbNew.Checked = True

        If Not pFavorites Is Nothing Then
            For Each tmpFavorite As SelUIKeyTextValue In pFavorites
                Me.cbxFavorites.Items.Add(tmpFavorite)
            Next
        End If

        ' With no favorites the overwrite option is disabled, so the user can only save under a
        ' new name.
        If Me.cbxFavorites.Items.Count = 0 Then
            Me.rdbOverwrite.Enabled = False
            Me.cbxFavorites.Enabled = False
        Else
            Me.rdbOverwrite.Enabled = True
            Me.cbxFavorites.Enabled = True
            ' Preselecting the first favorite gives the overwrite path a SelectedItem and
            ' non-blank text as soon as that mode is chosen.
            Me.cbxFavorites.SelectedIndex = 0
        End If

        ' This runs after rdbNew was checked, so it disables the combo box again even when
        ' favorites exist; the count test above really only decides whether rdbOverwrite is
        ' enabled.
        OnRadioButtonCheckChanged()
        OnFavoriteNameChanged()
    End Sub

    Private Sub InitTabOrder()
        ' Fixed indices from 101 give the order: both radio buttons, name box, favorites list, OK,
        ' Cancel.
        rdbNew.TabIndex = 101
        rdbOverwrite.TabIndex = 102
        edtName.TabIndex = 103
        cbxFavorites.TabIndex = 104
        btnOK.TabIndex = 105
        btnCancel.TabIndex = 106
    End Sub

    Private Sub OnRadioButtonCheckChanged()
        edtName.Enabled = rdbNew.Checked
        cbxFavorites.Enabled = rdbOverwrite.Checked
        CheckOKButtonEnabling()
    End Sub

    Private Sub OnFavoriteNameChanged()
        CheckOKButtonEnabling()
    End Sub

    Private Sub CheckOKButtonEnabling()
        If rdbOverwrite.Checked Then
            ' Trim means a name of only spaces, such as "   ", gives length 0 and keeps OK
            ' disabled.
            btnOK.Enabled = (Trim(cbxFavorites.Text).Length() > 0)
        Else
            btnOK.Enabled = (Trim(edtName.Text).Length() > 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns True and shows one error when the trimmed text matches the Text of any listed
    ''' favorite, stopping at the first match; for example, " Q1 " matches an item whose Text is
    ''' "Q1".
    ''' </summary>
    Private Function CheckErrors(ByVal iText As String) As Boolean
        Dim ret As Boolean = False
        For Each tmpInfo As SelUIKeyTextValue In Me.cbxFavorites.Items
            If Not tmpInfo Is Nothing AndAlso tmpInfo.Text = Trim(iText) Then
                SELErrorHandler.ShowError(SELTexts.FavoriteExists, "", "")
                ret = True
                Exit For
            End If
        Next
        Return ret
    End Function

#End Region 'private methods
#End Region 'Methods

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Mono closes a modal form as soon as a button hands it its DialogResult, before the
        ' button's Click runs, so a refused name closed the dialog; OK closes it with Close().
        btnOK.DialogResult = DialogResult.None
    End Sub

#End Region 'Constructor

#Region "Component event handlers"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal iEvents As System.EventArgs) Handles btnOK.Click
        mResult = New SelUISaveSelectionResult
        If rdbNew.Checked Then
            mResult.Overwrite = False
            If CheckErrors(edtName.Text) Then
                mResult = Nothing
                ' The form stays open after a duplicate-name error.
                Me.DialogResult = DialogResult.None
                Exit Sub
            End If
            ' A new favorite gets an empty key and the name exactly as typed, without trimming.
            mResult.Value = New SelUIKeyTextValue(String.Empty, edtName.Text)
        Else
            mResult.Overwrite = True
            ' In overwrite mode the chosen favorite object is returned itself, with its existing
            ' key.
            mResult.Value = CType(cbxFavorites.SelectedItem, SelUIKeyTextValue)
        End If

        ' Close ends ShowDialog, and Run then returns the result filled in above.
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub rdbNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbNew.CheckedChanged
        OnRadioButtonCheckChanged()
    End Sub

    Private Sub rdbOverwrite_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbOverwrite.CheckedChanged
        OnRadioButtonCheckChanged()
    End Sub

    Private Sub edtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtName.TextChanged
        OnFavoriteNameChanged()
    End Sub

#End Region 'Component event handlers

End Class

''' <summary>
''' Holds what the dialog returns: whether an existing favorite is overwritten, and the favorite's
''' key and text.
''' </summary>
Friend Class SelUISaveSelectionResult
    Public Overwrite As Boolean
    Public Value As SelUIKeyTextValue
End Class
