Partial Friend Class SelUIFormSaveSelection
    Inherits System.Windows.Forms.Form

#Region "Controls and Components"

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdbNew As System.Windows.Forms.RadioButton
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents edtName As System.Windows.Forms.TextBox
    Friend WithEvents rdbOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents cbxFavorites As System.Windows.Forms.ComboBox
    Friend WithEvents ttSaveSelection As System.Windows.Forms.ToolTip
    Friend WithEvents hlpSaveSelection As System.Windows.Forms.HelpProvider
#End Region 'Controls and Components

#Region "Dispose"

    ' Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region 'Dispose

#Region "Windows Form Designer generated code"

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SelUIFormSaveSelection))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rdbNew = New System.Windows.Forms.RadioButton()
        Me.lblName = New System.Windows.Forms.Label()
        Me.edtName = New System.Windows.Forms.TextBox()
        Me.rdbOverwrite = New System.Windows.Forms.RadioButton()
        Me.cbxFavorites = New System.Windows.Forms.ComboBox()
        Me.ttSaveSelection = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpSaveSelection = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(168, 160)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(264, 160)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'rdbNew
        '
        Me.rdbNew.Checked = True
        Me.rdbNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbNew.Location = New System.Drawing.Point(16, 16)
        Me.rdbNew.Name = "rdbNew"
        Me.rdbNew.Size = New System.Drawing.Size(232, 24)
        Me.rdbNew.TabIndex = 1
        Me.rdbNew.TabStop = True
        Me.rdbNew.Text = "Save as new favorite selection"
        '
        'lblName
        '
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Location = New System.Drawing.Point(33, 48)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(72, 23)
        Me.lblName.TabIndex = 8
        Me.lblName.Text = "Name"
        '
        'edtName
        '
        Me.edtName.Location = New System.Drawing.Point(96, 48)
        Me.edtName.MaxLength = 40
        Me.edtName.Name = "edtName"
        Me.edtName.Size = New System.Drawing.Size(256, 20)
        Me.edtName.TabIndex = 1
        Me.edtName.Text = ""
        '
        'rdbOverwrite
        '
        Me.rdbOverwrite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbOverwrite.Location = New System.Drawing.Point(16, 81)
        Me.rdbOverwrite.Name = "rdbOverwrite"
        Me.rdbOverwrite.Size = New System.Drawing.Size(240, 31)
        Me.rdbOverwrite.TabIndex = 3
        Me.rdbOverwrite.Text = "Overwrite existing favorite selection"
        '
        'cbxFavorites
        '
        Me.cbxFavorites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFavorites.Location = New System.Drawing.Point(32, 120)
        Me.cbxFavorites.Name = "cbxFavorites"
        Me.cbxFavorites.Size = New System.Drawing.Size(320, 21)
        Me.cbxFavorites.TabIndex = 4
        '
        'SelUIFormSaveSelection
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(362, 191)
        Me.Controls.Add(Me.cbxFavorites)
        Me.Controls.Add(Me.rdbOverwrite)
        Me.Controls.Add(Me.edtName)
        Me.Controls.Add(Me.rdbNew)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelUIFormSaveSelection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Selection"
        Me.ResumeLayout(False)

    End Sub

#End Region 'Windows Form Designer generated code

End Class
