''' <summary>
''' Pairs a date-time picker with a month calendar inside a frame, and keeps the two showing the
''' same date by copying each control's new value into the other. The frame's resize handler centres
''' the picker and places the calendar 22 pixels below it. Drops onto the calendar are passed on as
''' ItemsDragDropped. Double-clicks are detected by timing successive DateSelected events with the
''' three click fields. SelectedDates returns a one-item collection holding the picker's value.
''' </summary>
Public Class SelUICtrlCalendarView
    Inherits UserControl

    'Für Drag&Drop, Abfangen von DblClicks, wenn Systemeinstellung kürzer ist als die Behandlung:
    Private pLastClickPosition As Point
    ''' <summary>
    ''' Holds DateTime ticks (100 ns units), so the check below scales the system double-click time
    ''' from milliseconds by 10000.
    ''' </summary>
    Private pLastClickTime As Long
    ''' <summary>
    ''' After a pair of selections raises ItemDoubleClicked, the next quick selection starts a new
    ''' pair instead of raising the event again.
    ''' </summary>
    Private pLastClickRaisedDoubleClick As Boolean

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer notwendig.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

#Region "Public Properties/Methods"

    Public Event ItemsDragDropped()
    Public Event ItemDoubleClicked()

    Public ReadOnly Property SelectedDates() As Collection
        Get
            Dim lCol As New Collection
            pCalendar.Focus()
            lCol.Add(pDateTimePicker.Value)
            Return lCol
        End Get
    End Property

    'Property to set/get the culture used to draw the dates.
    Public Property Culture() As System.Globalization.CultureInfo
        Get
            Return pCalendar.Culture
        End Get
        Set(ByVal Value As System.Globalization.CultureInfo)
            pDateTimePicker.UseCurrentCulture = False
            ' For ja-JP, all three cultures are set to en-US instead, and the given culture is not
            ' applied.
            If Value.Name.Equals("ja-JP") Then
                pDateTimePicker.Culture = New System.Globalization.CultureInfo("en-US")
                pDateTimePicker.Calendar.Culture = New System.Globalization.CultureInfo("en-US")
                pCalendar.Culture = New System.Globalization.CultureInfo("en-US")
                Return
            End If
            pDateTimePicker.Culture = Value
            pDateTimePicker.Calendar.Culture = Value
            pCalendar.Culture = Value
        End Set
    End Property

#End Region

#Region "Handlers"
    Private Sub gbFrame_Resize(ByVal iSender As Object, ByVal iEvents As EventArgs) Handles gbFrame.Resize
        With Me.gbFrame
            ' Both the top and the left use the calendar's size. For example, a 300-pixel-high
            ' frame with a 162-pixel calendar gives a picker top of 69 and a calendar top of 91.
            Me.pDateTimePicker.Top = Convert.ToInt16((.Height - Me.pCalendar.Height) / 2)
            Me.pDateTimePicker.Left = Convert.ToInt16((.Width - Me.pCalendar.Width) / 2)
            Me.pCalendar.Top = Me.pDateTimePicker.Top + 22
            Me.pCalendar.Left = Me.pDateTimePicker.Left
        End With
    End Sub

    Private Sub pCalendar_DragDrop(ByVal isender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pCalendar.DragDrop
        RaiseEvent ItemsDragDropped()
    End Sub


    Private Sub pCalendar_DragEnter(ByVal isender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pCalendar.DragEnter
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub pDateTimePicker_ValueChanged(ByVal isender As Object, ByVal e As System.EventArgs) Handles pDateTimePicker.ValueChanged
        ' The equality guard stops the two ValueChanged and DateSelected handlers from repeatedly
        ' assigning the same value back to each other.
        If Not (pCalendar.Value = pDateTimePicker.Value) Then
            pCalendar.Value = pDateTimePicker.Value
        End If
    End Sub

    Private Sub pCalendar_DateSelected(ByVal isender As Object, ByVal e As System.EventArgs) Handles pCalendar.DateSelected
        If Not (pDateTimePicker.Value = pCalendar.Value) Then
            pDateTimePicker.Value = pCalendar.Value
        End If

        ' Counts as a double-click only if the previous selection was within the system
        ' double-click time and at the identical cursor position. For example, 500 ms allows
        ' 5,000,000 ticks.
        If Not (pLastClickRaisedDoubleClick) AndAlso ((DateTime.Now.Ticks - pLastClickTime) <= (SystemInformation.DoubleClickTime * 10000)) AndAlso (pLastClickPosition.Equals(Cursor.Position)) Then
            Me.DoubleClickInvoked()
            pLastClickRaisedDoubleClick = True
        Else
            pLastClickRaisedDoubleClick = False
        End If
        ' Recorded on every selection, so the next one is always compared with the one just before
        ' it.
        pLastClickPosition = Cursor.Position
        pLastClickTime = DateTime.Now.Ticks
    End Sub

    Protected Sub DoubleClickInvoked()
        RaiseEvent ItemDoubleClicked()
    End Sub

#End Region

End Class
