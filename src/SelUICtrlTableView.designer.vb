Partial Class SelUICtrlTableView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chCharacteristic As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAttribute1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAttribute2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvTableView As System.Windows.Forms.ListView
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvTableView = New System.Windows.Forms.ListView()
        Me.chCharacteristic = New System.Windows.Forms.ColumnHeader()
        Me.chAttribute1 = New System.Windows.Forms.ColumnHeader()
        Me.chAttribute2 = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lvTableView
        '
        Me.lvTableView.AllowDrop = True
        Me.lvTableView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCharacteristic, Me.chAttribute1, Me.chAttribute2})
        Me.lvTableView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvTableView.FullRowSelect = True
        Me.lvTableView.HideSelection = False
        Me.lvTableView.Location = New System.Drawing.Point(0, 0)
        Me.lvTableView.Name = "lvTableView"
        Me.lvTableView.Size = New System.Drawing.Size(150, 150)
        Me.lvTableView.TabIndex = 2
        Me.lvTableView.View = System.Windows.Forms.View.Details
        '
        'chCharacteristic
        '
        Me.chCharacteristic.Text = "Characteristic"
        Me.chCharacteristic.Width = 106
        '
        'chAttribute1
        '
        Me.chAttribute1.Text = "Attribute 1"
        Me.chAttribute1.Width = 86
        '
        'chAttribute2
        '
        Me.chAttribute2.Text = "Attribute 2"
        Me.chAttribute2.Width = 84
        '
        'SelUICtrlTableView
        '
        Me.Controls.Add(Me.lvTableView)
        Me.Name = "SelUICtrlTableView"
        Me.ResumeLayout(False)

    End Sub

End Class
