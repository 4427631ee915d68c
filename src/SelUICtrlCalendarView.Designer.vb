Imports com.sap.bi.et.selector.api
Partial Class SelUICtrlCalendarView

    'UserControl überschreibt den Löschvorgang und führt die Bereinigung durch,
    'bevor das Control gelöscht wird. Dadurch wird sichergestellt, dass an dieser
    'Stelle Code zum Bereinigen vorhanden ist und nicht übersehen wird.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents gbFrame As System.Windows.Forms.GroupBox
    Friend WithEvents pCalendar As Syncfusion.Windows.Forms.Tools.MonthCalendarAdv
    Friend WithEvents pDateTimePicker As Syncfusion.Windows.Forms.Tools.DateTimePickerAdv
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbFrame = New System.Windows.Forms.GroupBox()
        Me.pDateTimePicker = New Syncfusion.Windows.Forms.Tools.DateTimePickerAdv()
        Me.pCalendar = New Syncfusion.Windows.Forms.Tools.MonthCalendarAdv()
        Me.gbFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbFrame
        '
        Me.gbFrame.Controls.Add(Me.pDateTimePicker)
        Me.gbFrame.Controls.Add(Me.pCalendar)
        Me.gbFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbFrame.Location = New System.Drawing.Point(0, 0)
        Me.gbFrame.Name = "gbFrame"
        Me.gbFrame.Size = New System.Drawing.Size(256, 256)
        Me.gbFrame.TabIndex = 1
        Me.gbFrame.TabStop = False
        '
        'pDateTimePicker
        '
        Me.pDateTimePicker.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pDateTimePicker.Calendar.AllowMultipleSelection = False
        Me.pDateTimePicker.Calendar.DayNamesFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.pDateTimePicker.Calendar.DaysFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.pDateTimePicker.Calendar.DaysHeaderInterior = New Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.ForwardDiagonal, System.Drawing.Color.PeachPuff, System.Drawing.Color.AntiqueWhite)
        Me.pDateTimePicker.Calendar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pDateTimePicker.Calendar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pDateTimePicker.Calendar.Location = New System.Drawing.Point(0, 0)
        Me.pDateTimePicker.Calendar.MinValue = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.pDateTimePicker.Calendar.Name = "monthCalendar"
        Me.pDateTimePicker.Calendar.NoneButton.Location = New System.Drawing.Point(194, 0)
        Me.pDateTimePicker.Calendar.NoneButton.Visible = False
        Me.pDateTimePicker.Calendar.Size = New System.Drawing.Size(266, 174)
        Me.pDateTimePicker.Calendar.SizeToFit = True
        Me.pDateTimePicker.Calendar.Style = Syncfusion.Windows.Forms.VisualStyle.Office2003
        Me.pDateTimePicker.Calendar.TabIndex = 0
        Me.pDateTimePicker.Calendar.TodayButton.Location = New System.Drawing.Point(0, 0)
        Me.pDateTimePicker.Calendar.TodayButton.Size = New System.Drawing.Size(194, 20)
        Me.pDateTimePicker.Checked = False
        Me.pDateTimePicker.EnableNullDate = False
        Me.pDateTimePicker.EnableNullKeys = False
        Me.pDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.pDateTimePicker.Location = New System.Drawing.Point(48, 16)
        Me.pDateTimePicker.MinValue = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.pDateTimePicker.Name = "pDateTimePicker"
        Me.pDateTimePicker.ShowCheckBox = False
        Me.pDateTimePicker.ShowDropButton = False
        Me.pDateTimePicker.ShowUpDown = True
        Me.pDateTimePicker.Size = New System.Drawing.Size(203, 21)
        Me.pDateTimePicker.TabForwarding = True
        Me.pDateTimePicker.TabIndex = 3
        Me.pDateTimePicker.UseCurrentCulture = True
        '
        'pCalendar
        '
        Me.pCalendar.AllowMultipleSelection = False
        Me.pCalendar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pCalendar.DayNamesFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.pCalendar.DaysFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.pCalendar.DaysHeaderInterior = New Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.ForwardDiagonal, System.Drawing.Color.PeachPuff, System.Drawing.Color.AntiqueWhite)
        Me.pCalendar.Location = New System.Drawing.Point(48, 44)
        Me.pCalendar.MinValue = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.pCalendar.Name = "pCalendar"
        Me.pCalendar.NoneButton.Visible = False
        Me.pCalendar.Size = New System.Drawing.Size(203, 145)
        Me.pCalendar.Style = Syncfusion.Windows.Forms.VisualStyle.Office2003
        Me.pCalendar.TabIndex = 2
        Me.pCalendar.TodayButton.Location = New System.Drawing.Point(0, 0)
        Me.pCalendar.TodayButton.Size = New System.Drawing.Size(203, 20)
        Me.pCalendar.TodayButton.Text = SELTexts.TodaysText
        '
        'SelUICtrlCalendarView
        '
        Me.Controls.Add(Me.gbFrame)
        Me.Name = "SelUICtrlCalendarView"
        Me.Size = New System.Drawing.Size(256, 256)
        Me.gbFrame.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
