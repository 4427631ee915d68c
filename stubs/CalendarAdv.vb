Option Explicit On
Option Strict On

' Stand-in for the outside calendar controls MonthCalendarAdv and DateTimePickerAdv, written from
' what SelUICtrlCalendarView and SelUIFormVariableHierarchy need, on the System.Windows.Forms
' MonthCalendar and DateTimePicker.

Imports System.Globalization

Namespace Syncfusion.Windows.Forms.Tools

    ''' <summary>
    ''' A month calendar whose Value is the selected date. It accepts drops (AllowDrop is True),
    ''' so that items dragged onto it reach its DragEnter and DragDrop handlers. Culture is kept
    ''' for its callers; the month grid is drawn in the system's language.
    ''' </summary>
    Public Class MonthCalendarAdv
        Inherits MonthCalendar

        Private mCulture As CultureInfo = CultureInfo.CurrentCulture
        Private mDayNamesFont As Font
        Private mDaysFont As Font
        Private mDaysHeaderInterior As Syncfusion.Drawing.BrushInfo
        Private mSizeToFit As Boolean
        Private mStyle As Syncfusion.Windows.Forms.VisualStyle
        Private ReadOnly mNoneButton As New Button()
        Private ReadOnly mTodayButton As New Button()

        Public Sub New()
            MyBase.New()
            AllowDrop = True
        End Sub

        ''' <summary>
        ''' The selected date.
        ''' </summary>
        Public Property Value() As Date
            Get
                Return SelectionStart
            End Get
            Set(ByVal value As Date)
                SetDate(value)
            End Set
        End Property

        Public Property Culture() As CultureInfo
            Get
                Return mCulture
            End Get
            Set(ByVal value As CultureInfo)
                mCulture = value
            End Set
        End Property

        Public Property AllowMultipleSelection() As Boolean
            Get
                Return MaxSelectionCount > 1
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    MaxSelectionCount = 7
                Else
                    MaxSelectionCount = 1
                End If
            End Set
        End Property

        Public Property MinValue() As Date
            Get
                Return MinDate
            End Get
            Set(ByVal value As Date)
                MinDate = value
            End Set
        End Property

        ''' <summary>
        ''' The button that clears the date; the calendar keeps its settings and offers no such
        ''' button.
        ''' </summary>
        Public ReadOnly Property NoneButton() As Button
            Get
                Return mNoneButton
            End Get
        End Property

        ''' <summary>
        ''' Settings of the today button; the calendar shows today's date itself.
        ''' </summary>
        Public ReadOnly Property TodayButton() As Button
            Get
                Return mTodayButton
            End Get
        End Property

        Public Property DayNamesFont() As Font
            Get
                Return mDayNamesFont
            End Get
            Set(ByVal value As Font)
                mDayNamesFont = value
            End Set
        End Property

        ''' <summary>
        ''' The font of the day numbers, which the calendar takes as its font.
        ''' </summary>
        Public Property DaysFont() As Font
            Get
                Return mDaysFont
            End Get
            Set(ByVal value As Font)
                mDaysFont = value
                If value IsNot Nothing Then
                    Font = value
                End If
            End Set
        End Property

        Public Property DaysHeaderInterior() As Syncfusion.Drawing.BrushInfo
            Get
                Return mDaysHeaderInterior
            End Get
            Set(ByVal value As Syncfusion.Drawing.BrushInfo)
                mDaysHeaderInterior = value
            End Set
        End Property

        Public Property SizeToFit() As Boolean
            Get
                Return mSizeToFit
            End Get
            Set(ByVal value As Boolean)
                mSizeToFit = value
            End Set
        End Property

        Public Property Style() As Syncfusion.Windows.Forms.VisualStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As Syncfusion.Windows.Forms.VisualStyle)
                mStyle = value
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                mNoneButton.Dispose()
                mTodayButton.Dispose()
            End If
            MyBase.Dispose(pDisposing)
        End Sub

    End Class

    ''' <summary>
    ''' A date picker. With UseCurrentCulture False and a Culture set, it shows the date in that
    ''' culture's short date pattern. OnPopup is raised when the drop-down calendar opens.
    ''' </summary>
    Public Class DateTimePickerAdv
        Inherits DateTimePicker

        Private ReadOnly mCalendar As New MonthCalendarAdv()
        Private ReadOnly mPopupWindow As PopupCalendarHost
        Private mCulture As CultureInfo
        Private mUseCurrentCulture As Boolean = True
        Private mCultureFormatApplied As Boolean
        Private mChecked As Boolean
        Private mEnableNullDate As Boolean
        Private mEnableNullKeys As Boolean
        Private mTabForwarding As Boolean
        Private mShowDropButton As Boolean = True

        Public Event OnPopup As EventHandler

        Public Sub New()
            MyBase.New()
            mPopupWindow = New PopupCalendarHost(mCalendar)
            AddHandler mCalendar.FontChanged, AddressOf mCalendar_FontChanged
        End Sub

        ''' <summary>
        ''' The drop-down calendar shows the font set on Calendar.
        ''' </summary>
        Private Sub mCalendar_FontChanged(ByVal sender As Object, ByVal e As EventArgs)
            CalendarFont = mCalendar.Font
        End Sub

        ''' <summary>
        ''' The settings of the drop-down calendar.
        ''' </summary>
        Public ReadOnly Property Calendar() As MonthCalendarAdv
            Get
                Return mCalendar
            End Get
        End Property

        ''' <summary>
        ''' The drop-down that shows Calendar.
        ''' </summary>
        Public ReadOnly Property PopupWindow() As PopupCalendarHost
            Get
                Return mPopupWindow
            End Get
        End Property

        Public Property Culture() As CultureInfo
            Get
                Return mCulture
            End Get
            Set(ByVal value As CultureInfo)
                mCulture = value
                ApplyCulture()
            End Set
        End Property

        Public Property UseCurrentCulture() As Boolean
            Get
                Return mUseCurrentCulture
            End Get
            Set(ByVal value As Boolean)
                mUseCurrentCulture = value
                ApplyCulture()
            End Set
        End Property

        Public Property MinValue() As Date
            Get
                Return MinDate
            End Get
            Set(ByVal value As Date)
                MinDate = value
            End Set
        End Property

        ''' <summary>
        ''' Kept apart from the check box state, so that False leaves the value valid.
        ''' </summary>
        Public Shadows Property Checked() As Boolean
            Get
                Return mChecked
            End Get
            Set(ByVal value As Boolean)
                mChecked = value
            End Set
        End Property

        Public Property EnableNullDate() As Boolean
            Get
                Return mEnableNullDate
            End Get
            Set(ByVal value As Boolean)
                mEnableNullDate = value
            End Set
        End Property

        Public Property EnableNullKeys() As Boolean
            Get
                Return mEnableNullKeys
            End Get
            Set(ByVal value As Boolean)
                mEnableNullKeys = value
            End Set
        End Property

        Public Property TabForwarding() As Boolean
            Get
                Return mTabForwarding
            End Get
            Set(ByVal value As Boolean)
                mTabForwarding = value
            End Set
        End Property

        ''' <summary>
        ''' ShowUpDown decides whether the drop button shows; this value is only kept.
        ''' </summary>
        Public Property ShowDropButton() As Boolean
            Get
                Return mShowDropButton
            End Get
            Set(ByVal value As Boolean)
                mShowDropButton = value
            End Set
        End Property

        ''' <summary>
        ''' Handled as the event, since not every runtime raises it through OnDropDown.
        ''' </summary>
        Private Sub Me_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DropDown
            RaiseEvent OnPopup(Me, e)
        End Sub

        Private Sub ApplyCulture()
            If Not mUseCurrentCulture AndAlso mCulture IsNot Nothing Then
                CustomFormat = mCulture.DateTimeFormat.ShortDatePattern
                Format = DateTimePickerFormat.Custom
                mCultureFormatApplied = True
            ElseIf mCultureFormatApplied Then
                Format = DateTimePickerFormat.Short
                mCultureFormatApplied = False
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                mCalendar.Dispose()
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        ''' <summary>
        ''' The drop-down of a DateTimePickerAdv, holding its calendar.
        ''' </summary>
        Public Class PopupCalendarHost

            Private ReadOnly mCalendar As MonthCalendarAdv

            Friend Sub New(ByVal pCalendar As MonthCalendarAdv)
                MyBase.New()
                mCalendar = pCalendar
            End Sub

            Public ReadOnly Property Calendar() As MonthCalendarAdv
                Get
                    Return mCalendar
                End Get
            End Property

        End Class

    End Class

End Namespace
