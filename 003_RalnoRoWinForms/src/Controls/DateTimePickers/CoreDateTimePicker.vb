' Customizes a Telerik date picker. Its calendar popup shows a footer with Clear and Today buttons
' but no status text, the time picker is hidden, and the mouse wheel changes the text box only
' while it has focus. The constructor takes the calendar behavior once, keeps its calendar, and
' wires the button, focus and wheel handlers. SetButtonReadOnly later works through that stored
' calendar, and the Value property keeps Text in step with NullableValue.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings

Namespace Controls.DateTimePickers
Public Class CoreDateTimePicker
    Inherits RadDateTimePicker

    Private ReadOnly _calendar As RadCalendar

    Public Sub New()
        ' Mouse Wheel is disabled by default to prevent accidental modification when scrolling the form
        Dim calendarPicker = DirectCast(Me.DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar)

        ' Calendar
        _calendar = calendarPicker.Calendar
        _calendar.ShowFooter = True
        _calendar.CalendarElement.CalendarStatusElement.HideText()

        ' Dropdown
        calendarPicker.DropDownSizingMode = SizingMode.None

        ' TimePicker
        Me.DateTimePickerElement.ShowTimePicker = False

        ' Textbox
        Me.DateTimePickerElement.TextBoxElement.EnableMouseWheel = False

        ' Both footer buttons close the popup; the Today handler also sets the value before
        ' closing it.
        AddHandler _calendar.ClearButton.Click, AddressOf CalendarButton_Click
        AddHandler _calendar.TodayButton.Click, AddressOf CalendarTodayButton_Click

        ' Gaining and losing focus turn the wheel flag on and off, so scrolling over an unfocused
        ' picker leaves its date alone.
        AddHandler DateTimePickerElement.TextBoxElement.TextBoxItem.GotFocus, AddressOf DateTimePickerElement_TextBoxItemGotFocus
        AddHandler DateTimePickerElement.TextBoxElement.TextBoxItem.LostFocus, AddressOf DateTimePickerElement_TextBoxItemLostFocus
        AddHandler DateTimePickerElement.TextBoxElement.MouseWheel, AddressOf DateTimePickerElement_TextBoxItemMouseWheel

    End Sub

    ''' <summary>
    ''' Shadows the base Value for callers in this assembly. Setting it also rewrites Text with
    ''' CustomFormat, and null clears the text.
    ''' </summary>
    Friend Shadows Property Value As Date?
        Get
            Return NullableValue
        End Get
        Set(objValue As Date?)
            NullableValue = objValue
            If NullableValue.HasValue Then
                Text = NullableValue.Value.ToString(CustomFormat)
            Else
                Text = Nothing
            End If
        End Set
    End Property

    Friend Sub SetButtonReadOnly(ByVal isReadOnly As Boolean)
        _calendar.ClearButton.Enabled = Not isReadOnly
        _calendar.TodayButton.Enabled = Not isReadOnly
    End Sub

    Friend Sub SelectNextEditableItem()
        ' Assumes the text box item sits inside a masked edit element whose provider is a date
        ' provider; that provider moves the selection to the next date part.
        Dim Edit = CType(DateTimePickerElement.TextBoxElement.TextBoxItem.Parent, RadMaskedEditBoxElement)
        Dim provider As MaskDateTimeProvider = CType(Edit.Provider, MaskDateTimeProvider)
        provider.SelectNextEditableItem()
    End Sub

#Region "Events"

    Private Sub CalendarTodayButton_Click(sender As Object, e As EventArgs)
        WFSV.LogUserActivity(String.Format("{0} CalendarTodayButton Clicked", Name))
        DateTimePickerElement.Value = Date.Today
        CType(DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar).PopupControl.HideControl()
    End Sub

    Private Sub CalendarButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        CType(DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar).PopupControl.HideControl()
    End Sub

    ''' <summary>
    ''' Runs on leaving, so the first two characters are already selected when focus comes back.
    ''' </summary>
    Private Sub DateTimePicker_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' Ensure the Hours are selected if the control is tabbed into
        Dim ms = CType(CType(DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar).TextBoxElement, RadTextBoxElement).TextBoxItem

        ms.SelectionStart = 0
        ms.SelectionLength = 2
    End Sub

    Private Sub DateTimePickerElement_TextBoxItemGotFocus(sender As Object, e As EventArgs)
        DateTimePickerElement.TextBoxElement.EnableMouseWheel = True
    End Sub

    Private Sub DateTimePickerElement_TextBoxItemLostFocus(sender As Object, e As EventArgs)
        DateTimePickerElement.TextBoxElement.EnableMouseWheel = False
    End Sub

    Private Sub DateTimePickerElement_TextBoxItemMouseWheel(sender As Object, e As MouseEventArgs)
        CType(e, HandledMouseEventArgs).Handled = DateTimePickerElement.TextBoxElement.EnableMouseWheel
    End Sub

#End Region ' Events

End Class
End Namespace
