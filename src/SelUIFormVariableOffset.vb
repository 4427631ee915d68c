''' <summary>
''' A dialog that shows a variable's name and description and lets the user edit an integer offset
''' for it. The Friend constructor stores the three values, then sets captions and tooltips from
''' api.SELTexts and loads the stored values into the controls. Clicking OK copies the numeric
''' control's value back into pVarOffset, which OffsetValue returns. If the dialog closes without
''' OK, OffsetValue still returns the offset that was passed in.
''' </summary>
Public Class SelUIFormVariableOffset

#Region "local declarations"
    Private pVarName As String
    Private pVarDescription As String
    Private pVarOffset As Integer
#End Region

#Region "constructors"
    ''' <summary>
    ''' Private, so callers must use the overload that supplies the variable's values.
    ''' </summary>
    Private Sub New()
        ' for the Windows Form Designer
        InitializeComponent()
    End Sub

    Friend Sub New(ByVal iVarName As String, ByVal iVarDescription As String, Optional ByVal iVarOffset As Integer = 0)
        Me.New()
        Init(iVarName, iVarDescription, iVarOffset)
    End Sub
#End Region

#Region "private methods"
    ''' <summary>
    ''' InitValues must run before InitTexts, because InitTexts copies the stored fields into the
    ''' labels and the numeric control; in the other order they would show empty text and zero.
    ''' </summary>
    Private Sub Init(ByVal iVarName As String, ByVal iVarDescription As String, Optional ByVal iVarOffset As Integer = 0)
        InitValues(iVarName, iVarDescription, iVarOffset)
        InitTexts()
    End Sub

    Private Sub InitTexts()
        lblVarName.Text = api.SELTexts.VariableName
        lblVarDescription.Text = api.SELTexts.VariableDescription
        lblVarOffset.Text = api.SELTexts.VariableOffset

        btnCancel.Text = api.SELTexts.Cancel
        btnOK.Text = api.SELTexts.Ok

        lblVarNameValue.Text = pVarName
        lblVarDescriptionValue.Text = pVarDescription
        ' A NumericUpDown throws ArgumentOutOfRangeException when Value is set outside its
        ' Minimum..Maximum range, so the incoming offset must fit the range set on the control.
        nudOffSetValue.Value = pVarOffset

        ttVarOffset.SetToolTip(btnOK, api.SELTexts.OkToolTip)
        ttVarOffset.SetToolTip(btnCancel, api.SELTexts.CancelToolTip)
    End Sub

    Private Sub InitValues(ByVal iVarName As String, ByVal iVarDescription As String, Optional ByVal iVarOffset As Integer = 0)
        pVarName = iVarName
        pVarDescription = iVarDescription
        pVarOffset = iVarOffset
    End Sub

    Private Sub OnOkClick()
        ' Convert.ToInt32 rounds a fractional Decimal to the nearest integer, with halves going to
        ' the even one (2.5 becomes 2).
        pVarOffset = Convert.ToInt32(nudOffSetValue.Value)
    End Sub
#End Region

#Region "Eigenschaften"
    Friend ReadOnly Property OffsetValue() As Integer
        Get
            OffsetValue = pVarOffset
        End Get
    End Property
#End Region 'Eigenschaften

#Region "Event Handlers"
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOkClick()
    End Sub
#End Region

End Class
