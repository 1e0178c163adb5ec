' Wraps a Telerik picker in a user control. It exposes a nullable Value with seconds trimmed,
' switches between date and date-time modes through HasTime, and maps keyboard shortcuts. Value
' changes pass through DateTimePicker_ValueChanged, which strips the time in date-only mode and
' re-raises ValueChanged unless WFSV suppresses events. _prevText snapshots the value text so that
' HasTextChanged can compare against it; the Value setter refreshes that snapshot. ApplyReadOnly
' and ApplyFullAccess toggle editing, the footer buttons and the arrow together.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings

Namespace Controls.DateTimePickers
Partial Public Class DateTimePicker
    Inherits RalnoRo.WinForms.Controls.Base.BaseControl

    ''' <summary>
    ''' Dropdown size in date-only mode; the constructor applies it and the HasTime setter restores
    ''' it.
    ''' </summary>
    Private CALENDAR_DATE_HEIGHT As Integer = 210
    Private CALENDAR_DATE_WIDTH As Integer = 240

    ''' <summary>
    ''' Dropdown size used while the time picker is shown.
    ''' </summary>
    Private CALENDAR_DATETIME_HEIGHT As Integer = 350
    Private CALENDAR_DATETIME_WIDTH As Integer = 380

    ''' <summary>
    ''' Calendar size inside the date-time dropdown, smaller than the dropdown itself.
    ''' </summary>
    Private CALENDAR_DATETIME_DATE_HEIGHT As Integer = 210
    Private CALENDAR_DATETIME_DATE_WIDTH As Integer = 200

    ''' <summary>
    ''' Snapshot of NullableValue.ToString from the last reset; an empty Nullable gives an empty
    ''' string.
    ''' </summary>
    Protected _prevText As String

    Public Sub New()
        InitializeComponent()
        Dock = DockStyle.Fill

        TelerikDateTimePicker.NullableValue = Nothing
        TelerikDateTimePicker.NullText = ""
        TelerikDateTimePicker.DateTimePickerElement.ResetNullText()
        ' Day and month are both 01, so the string parses the same under either day-month order.
        TelerikDateTimePicker.MinDate = "01/01/1900 00:00"
        TelerikDateTimePicker.MaxDate = "01/01/2050 00:00"

        TabStop = True

        IsReadOnly = False

        ' Goes through the Value setter, so ResetValue runs and _prevText starts out empty.
        Value = Nothing

        TelerikDateTimePicker.CalendarSize = New Size(CALENDAR_DATE_WIDTH, CALENDAR_DATE_HEIGHT)
        TelerikDateTimePicker.Font = Helpers.StyleHelper.GetFont(8.25F, False, False)

        ' The handlers go on the hosted text box control. Pressing Tab or leaving it raises
        ' Validated with that box as sender and Nothing as event args.
        AddHandler CType(Me.TelerikDateTimePicker.DateTimePickerElement.TextBoxElement.TextBoxItem, RadHostItem).HostedControl.PreviewKeyDown, AddressOf DateTimePicker_TextBoxItemPreviewKeyDown
        AddHandler CType(Me.TelerikDateTimePicker.DateTimePickerElement.TextBoxElement.TextBoxItem, RadHostItem).HostedControl.Leave, AddressOf DateTimePicker_TextBoxItemLeave

    End Sub

    Public Sub ResetPrevText()
        _prevText = TelerikDateTimePicker.NullableValue.ToString
    End Sub

    Public Event ValueChanged(sender As Object, e As EventArgs)
    Public Event EnterKeyPressed(sender As Object, e As KeyEventArgs)
    Public Event Validated(sender As Object, e As EventArgs)

    Public Property MinValue As Date

    Public Property MaxValue As Date

    Public Property InitialValue As Date?

    Friend Overrides ReadOnly Property TelerikControl As RadControl
        Get
            Return TelerikDateTimePicker
        End Get
    End Property

    Public Overrides Property FormatString() As String
        Get
            Return TelerikDateTimePicker.CustomFormat
        End Get
        Set(value As String)
            ' Format is forced to Custom before the pattern is applied, because the picker only
            ' uses CustomFormat in that mode.
            TelerikDateTimePicker.Format = [DateTimePickerFormat].Custom
            TelerikDateTimePicker.CustomFormat = value
        End Set
    End Property

    Public Property Value As DateTime?
        Get
            Dim ret = TelerikDateTimePicker.NullableValue

            ' Drops seconds, then milliseconds. For example, 14:35:47.250 becomes 14:35:00.250
            ' after AddSeconds(-47), then 14:35:00.000 after AddMilliseconds(-250).
            If ret.HasValue Then
                Dim tmp = ret.Value
                tmp = tmp.AddSeconds(tmp.Second * -1)
                tmp = tmp.AddMilliseconds(tmp.Millisecond * -1)
                ret = New DateTime?(tmp)
            End If

            Return ret
        End Get
        Set(value As DateTime?)

            ' Null goes through ResetValue, so the mask selection and calendar focus reset as
            ' well. Either branch refreshes _prevText, so HasTextChanged is False right after a
            ' set.
            If value Is Nothing Then
                ' Reset to default value
                ResetValue()
            Else
                TelerikDateTimePicker.NullableValue = value
            End If

            ' Reset prev text
            ResetPrevText()
        End Set
    End Property

    Public Property HasTime As Boolean
        Get
            Return TelerikDateTimePicker.DateTimePickerElement.ShowTimePicker
        End Get
        Set(value As Boolean)
            TelerikDateTimePicker.DateTimePickerElement.ShowTimePicker = value
            ' The dropdown min and max sizes get the same value, which fixes the popup size for
            ' each mode; only date-time mode resizes the inner calendar.
            Dim calendarPicker = CType(TelerikDateTimePicker.DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar)

            Dim newDropDownSize As Size

            If value Then
                newDropDownSize = New Size(CALENDAR_DATETIME_WIDTH, CALENDAR_DATETIME_HEIGHT)
                TelerikDateTimePicker.DateTimePickerElement.Calendar.Size = New Size(CALENDAR_DATETIME_DATE_WIDTH, CALENDAR_DATETIME_DATE_HEIGHT)
            Else
                newDropDownSize = New Size(CALENDAR_DATE_WIDTH, CALENDAR_DATE_HEIGHT)
            End If
            TelerikDateTimePicker.DateTimePickerElement.ShowCurrentTime = value

            calendarPicker.DropDownMinSize = newDropDownSize
            calendarPicker.DropDownMaxSize = newDropDownSize
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return TelerikDateTimePicker.BackColor
        End Get
        Set(value As Color)
            TelerikDateTimePicker.BackColor = value
        End Set
    End Property

    Public Overrides Property ForeColor() As Color
        Get
            Return TelerikDateTimePicker.ForeColor
        End Get
        Set(value As Color)
            TelerikDateTimePicker.ForeColor = value
        End Set
    End Property

    Public ReadOnly Property HasTextChanged() As Boolean
        Get
            ' Compares formatted strings against the snapshot, not dates, so the text follows the
            ' current culture. Null against a null snapshot is empty versus empty and gives False.
            Return If(TelerikDateTimePicker.NullableValue.ToString <> _prevText, True, False)
        End Get
    End Property

    Public ReadOnly Property PrevText As String
        Get
            Return _prevText
        End Get
    End Property

#Region "Events"

    Private Sub DateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TelerikDateTimePicker.ValueChanged

        ' Date-only mode removes any time part by keeping only the date part of the value.
        ' A failure clears the value.
        If Not Me.HasTime AndAlso TelerikDateTimePicker.NullableValue.HasValue Then

            Try
                TelerikDateTimePicker.NullableValue = TelerikDateTimePicker.NullableValue.Value.Date

            Catch ex As Exception

                ' Built before the value is cleared so the message still shows the rejected value.
                Dim message = String.Format("{0} applying the date '{1}', please try again", "An error occurred while", TelerikDateTimePicker.NullableValue)

                ' Reset everything
                TelerikDateTimePicker.NullableValue = Nothing
                RalnoRo.WinForms.Base.App.MainForm.LogHandledWindowsException("DateTimePicker.DateTimePicker_ValueChanged", message, Me.Name, ex)

                Helpers.MessageBoxHelper.ShowOK(message, False)

            End Try

        End If

        ' Raised after the failure path too, unless events are suppressed.
        If Not WFSV.IsSuppressEvents Then
            RaiseEvent ValueChanged(Me, e)
        End If
    End Sub

    Private Sub DateTimePicker_Click(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TelerikDateTimePicker.Click
        WFSV.LogUserActivity(String.Format("{0} Clicked", Me.Name))
    End Sub

    ''' <summary>
    ''' Does nothing while events are suppressed or the picker is read-only. Keys are checked in
    ''' order, and the first match swallows the key press. Delete or Backspace clears the value,
    ''' Return raises EnterKeyPressed, T sets the current date and time, comma moves to the next
    ''' date part, and close-tab keys are dropped.
    ''' </summary>
    Private Sub DateTimePicker_KeyDown(sender As Object, e As KeyEventArgs) Handles TelerikDateTimePicker.KeyDown

        If WFSV.IsSuppressEvents OrElse TelerikDateTimePicker.ReadOnly Then Exit Sub

        If {Keys.Delete, Keys.Back}.Contains(e.KeyCode) Then
            e.SuppressKeyPress = True
            ' Reset to default value
            ResetValue()
            Exit Sub
        End If

        If {Keys.Return}.Contains(e.KeyCode) Then
            e.SuppressKeyPress = True
            RaiseEvent EnterKeyPressed(sender, e)
            Exit Sub
        End If

        If {Keys.T}.Contains(e.KeyCode) Then
            e.SuppressKeyPress = True
            ' In date-only mode, ValueChanged then strips the time from this value.
            TelerikDateTimePicker.NullableValue = Date.Now
            Exit Sub
        End If

        If {Keys.Oemcomma}.Contains(e.KeyCode) Then
            e.SuppressKeyPress = True
            TelerikDateTimePicker.SelectNextEditableItem()
            Exit Sub
        End If

        If {WFSV.CloseTabKeys}.Contains(e.KeyCode) Then
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Numbers value
        If Not TelerikDateTimePicker.NullableValue.HasValue Then

            ' Applies only while the value is empty. A digit 1 to 9 picks that day of the current
            ' month at midnight, so D7 minus D0 gives day 7; Up or Down picks day 1. Days 1 to 9
            ' exist in every month, so the Date constructor cannot fail here.
            If ((e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad1 And e.KeyCode <= Keys.NumPad9) OrElse e.KeyCode = Keys.Up) _
            OrElse e.KeyCode = Keys.Down Then
                e.SuppressKeyPress = True

                Dim day As Integer

                If e.KeyCode = Keys.NumPad0 OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
                    day = 1

                ElseIf e.KeyCode <= Keys.D9 Then
                    day = e.KeyCode - Keys.D0
                ElseIf e.KeyCode <= Keys.NumPad9 Then
                    day = e.KeyCode - Keys.NumPad0
                End If

                TelerikDateTimePicker.NullableValue = New Date(Date.Today.Year, Date.Today.Month, day, 0, 0, 0)

                Exit Sub

            End If

        End If

    End Sub

    Private Sub DateTimePicker_TextBoxItemPreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        If {Keys.Tab}.Contains(e.KeyCode) Then
            RaiseEvent Validated(sender, Nothing)
        End If
    End Sub

    Protected Sub DateTimePicker_TextBoxItemLeave(sender As Object, e As EventArgs)
        RaiseEvent Validated(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Selects the first mask field, then clears or assigns the value. It then moves the calendar's
    ''' focused date back to today so the popup opens on the current month.
    ''' </summary>
    Private Sub ResetValue(Optional newValue As Date? = Nothing)

        ' Select the first Range
        CType(TelerikDateTimePicker.DateTimePickerElement.TextBoxElement.Provider, MaskDateTimeProvider).SelectFirstEditableItem()

        ' Reset value
        If Not newValue.HasValue Then
            TelerikDateTimePicker.DateTimePickerElement.SetToNullValue()
        Else
            TelerikDateTimePicker.NullableValue = newValue
        End If

        'Set the calendar focused date to Today.
        With TelerikDateTimePicker.DateTimePickerElement.Calendar
            ' Changes focus only when it differs, so a calendar already on today is left
            ' untouched.
            If DateTime.Compare(.FocusedDate, DateTime.Today) <> 0 Then
                .RemoveFocusedDate(True)
                .FocusedDate = DateTime.Today
            End If
        End With

    End Sub
#End Region ' Events

    ''' <summary>
    ''' Calls the base first, then enables the inner picker, its footer buttons and the dropdown
    ''' arrow together; ApplyReadOnly does the same steps with everything disabled.
    ''' </summary>
    Public Overrides Sub ApplyFullAccess()
        MyBase.ApplyFullAccess()

        TelerikDateTimePicker.ReadOnly = False
        TelerikDateTimePicker.SetButtonReadOnly(isReadOnly:=False)
        TelerikDateTimePicker.DateTimePickerElement.ArrowButton.Enabled = True
    End Sub

    Public Overrides Sub ApplyReadOnly()
        MyBase.ApplyReadOnly()

        TelerikDateTimePicker.ReadOnly = True
        TelerikDateTimePicker.SetButtonReadOnly(isReadOnly:=True)
        TelerikDateTimePicker.DateTimePickerElement.ArrowButton.Enabled = False
    End Sub

End Class
End Namespace
