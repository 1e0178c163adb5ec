' Stand-in for Telerik WinControls (not to be had here): text boxes, masked edit box, date and time
' pickers, built on System.Windows.Forms text boxes and MonthCalendar.
Imports System.ComponentModel
Imports System.Globalization
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

Namespace Telerik.WinControls.UI

    ''' <summary>
    ''' Each editor wraps one Windows Forms TextBox inside a RadControl, and the elements only point
    ''' at that box. Unlike Telerik's editors, masks are not enforced while typing, apart from the
    ''' date picker's part-by-part entry. NullText is not drawn as a placeholder, and the time
    ''' picker opens no clock drop-down.
    ''' </summary>
    Public Enum MaskType
        None
        Standard
        Numeric
        DateTime
        Regex
        IP
        EMail
        TimeSpan
    End Enum

    ''' <summary>An element that hosts a Windows Forms control.</summary>
    Public Class RadHostItem
        Inherits RadElement

        Public Sub New(hostedControl As Control)
            Me.HostedControl = hostedControl
            HostControl = hostedControl
        End Sub

        Public ReadOnly Property HostedControl As Control
    End Class

    ''' <summary>The text box inside a text box element.</summary>
    Public Class RadTextBoxItem
        Inherits RadHostItem

        Public Event GotFocus As EventHandler
        Public Event LostFocus As EventHandler

        Public Sub New(textBox As TextBox)
            MyBase.New(textBox)
            Me.TextBox = textBox
            AddHandler textBox.GotFocus, Sub(s, e) RaiseEvent GotFocus(Me, e)
            AddHandler textBox.LostFocus, Sub(s, e) RaiseEvent LostFocus(Me, e)
        End Sub

        Public ReadOnly Property TextBox As TextBox

        Public Property MaxLength As Integer
            Get
                Return TextBox.MaxLength
            End Get
            Set(value As Integer)
                TextBox.MaxLength = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return TextBox.ReadOnly
            End Get
            Set(value As Boolean)
                TextBox.ReadOnly = value
            End Set
        End Property

        Public Property SelectionStart As Integer
            Get
                Return TextBox.SelectionStart
            End Get
            Set(value As Integer)
                TextBox.SelectionStart = Math.Max(0, Math.Min(value, TextBox.TextLength))
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return TextBox.SelectionLength
            End Get
            Set(value As Integer)
                TextBox.SelectionLength = Math.Max(0, Math.Min(value, TextBox.TextLength - TextBox.SelectionStart))
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return TextBox.BackColor
            End Get
            Set(value As Color)
                If value <> Color.Empty AndAlso value <> Color.Transparent Then TextBox.BackColor = value
            End Set
        End Property
    End Class

    ''' <summary>Moves the selection between the date/time parts of a masked text.</summary>
    Public Class MaskDateTimeProvider
        Private ReadOnly _textBox As TextBox

        Public Sub New(textBox As TextBox)
            _textBox = textBox
        End Sub

        Friend Function Parts() As List(Of Tuple(Of Integer, Integer))
            Dim result As New List(Of Tuple(Of Integer, Integer))
            Dim text = _textBox.Text
            Dim i = 0
            While i < text.Length
                If Char.IsLetterOrDigit(text(i)) Then
                    Dim start = i
                    While i < text.Length AndAlso Char.IsLetterOrDigit(text(i))
                        i += 1
                    End While
                    result.Add(Tuple.Create(start, i - start))
                Else
                    i += 1
                End If
            End While
            Return result
        End Function

        Public Sub SelectFirstEditableItem()
            Dim p = Parts()
            If p.Count = 0 Then Exit Sub
            _textBox.Select(p(0).Item1, p(0).Item2)
        End Sub

        Public Sub SelectNextEditableItem()
            Dim p = Parts()
            For Each part In p
                If part.Item1 > _textBox.SelectionStart Then
                    _textBox.Select(part.Item1, part.Item2)
                    Exit Sub
                End If
            Next
        End Sub
    End Class

    Public Class RadTextBoxElement
        Inherits RadElement

        Public Sub New(textBox As TextBox)
            TextBoxItem = New RadTextBoxItem(textBox)
            AddChild(TextBoxItem)
            HostControl = textBox
            AddHandler textBox.MouseWheel, Sub(s, e) RaiseMouseWheel(New HandledMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta))
        End Sub

        Public ReadOnly Property TextBoxItem As RadTextBoxItem
        Public Property EnableMouseWheel As Boolean = True
        Public Property Provider As Object
    End Class

    Public Class RadMaskedEditBoxElement
        Inherits RadTextBoxElement

        Public Sub New(textBox As TextBox)
            MyBase.New(textBox)
            AddChild(Fill)
            Provider = New MaskDateTimeProvider(textBox)
        End Sub

        Public ReadOnly Property Fill As New FillPrimitive
        Public Property TextMaskFormat As MaskFormat = MaskFormat.IncludeLiterals
    End Class

    ''' <summary>
    ''' Base of the text editors: a RadControl holding one text box, whose keyboard, focus and
    ''' text events are raised as the control's own.
    ''' </summary>
    Public Class RadTextEditorBase
        Inherits RadControl

        Protected ReadOnly InnerTextBox As New TextBox With {.BorderStyle = BorderStyle.FixedSingle, .Dock = DockStyle.Fill}
        Private _nullText As String = ""

        Public Sub New()
            Controls.Add(InnerTextBox)
            Height = InnerTextBox.PreferredHeight
            AddHandler InnerTextBox.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler InnerTextBox.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler InnerTextBox.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler InnerTextBox.PreviewKeyDown, Sub(s, e) OnPreviewKeyDown(e)
            AddHandler InnerTextBox.TextChanged, Sub(s, e) OnInnerTextChanged(e)
            AddHandler InnerTextBox.MouseClick, Sub(s, e) OnClick(e)
            AddHandler InnerTextBox.MouseDown, Sub(s, e) OnMouseDown(e)
            AddHandler InnerTextBox.GotFocus, Sub(s, e) OnGotFocus(e)
            AddHandler InnerTextBox.LostFocus, Sub(s, e) OnLostFocus(e)
            ' Mono gives a multi-line box its first height again when its window is made (a page or
            ' dialog shown later), leaving only its scroll bar: the box is laid out to fill again.
            AddHandler InnerTextBox.SizeChanged, Sub(s, e) If InnerTextBox.Multiline AndAlso InnerTextBox.Height < ClientSize.Height - Padding.Vertical Then PerformLayout()
        End Sub

        Protected Overridable Sub OnInnerTextChanged(e As EventArgs)
            OnTextChanged(e)
        End Sub

        Public Overrides Property Text As String
            Get
                Return InnerTextBox?.Text
            End Get
            Set(value As String)
                InnerTextBox.Text = If(value, "")
            End Set
        End Property

        Public Overrides Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
                InnerTextBox.Font = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                If value = Color.Transparent OrElse value = Color.Empty Then Exit Property
                InnerTextBox.BackColor = value
                MyBase.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                InnerTextBox.ForeColor = value
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' NullText is only stored here. The date and time pickers show it as their empty text, but
        ''' a plain RadTextBox does not draw it as Telerik's greyed placeholder when the box is
        ''' empty.
        ''' </summary>
        Public Property NullText As String
            Get
                Return _nullText
            End Get
            Set(value As String)
                _nullText = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return InnerTextBox.ReadOnly
            End Get
            Set(value As Boolean)
                InnerTextBox.ReadOnly = value
            End Set
        End Property

        Public Property Multiline As Boolean
            Get
                Return InnerTextBox.Multiline
            End Get
            Set(value As Boolean)
                InnerTextBox.Multiline = value
            End Set
        End Property

        Public Property AcceptsReturn As Boolean
            Get
                Return InnerTextBox.AcceptsReturn
            End Get
            Set(value As Boolean)
                InnerTextBox.AcceptsReturn = value
            End Set
        End Property

        Public Property ScrollBars As ScrollBars
            Get
                Return InnerTextBox.ScrollBars
            End Get
            Set(value As ScrollBars)
                InnerTextBox.ScrollBars = value
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return InnerTextBox.MaxLength
            End Get
            Set(value As Integer)
                InnerTextBox.MaxLength = value
            End Set
        End Property

        Public Property PasswordChar As Char
            Get
                Return InnerTextBox.PasswordChar
            End Get
            Set(value As Char)
                InnerTextBox.PasswordChar = value
            End Set
        End Property

        Public Property TextAlign As HorizontalAlignment
            Get
                Return InnerTextBox.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                InnerTextBox.TextAlign = value
            End Set
        End Property

        Public Property SelectionStart As Integer
            Get
                Return InnerTextBox.SelectionStart
            End Get
            Set(value As Integer)
                InnerTextBox.SelectionStart = Math.Max(0, Math.Min(value, InnerTextBox.TextLength))
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return InnerTextBox.SelectionLength
            End Get
            Set(value As Integer)
                InnerTextBox.SelectionLength = Math.Max(0, Math.Min(value, InnerTextBox.TextLength - InnerTextBox.SelectionStart))
            End Set
        End Property

        Public Sub SelectAll()
            InnerTextBox.SelectAll()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not InnerTextBox.Focused Then InnerTextBox.Focus()
        End Sub
    End Class

    Public Class RadTextBox
        Inherits RadTextEditorBase

        Public Sub New()
            TextBoxElement = New RadTextBoxElement(InnerTextBox)
            RootElement.AddChild(TextBoxElement)
        End Sub

        Public ReadOnly Property TextBoxElement As RadTextBoxElement
    End Class

    ''' <summary>
    ''' A text box with a mask: Numeric masks are .NET number formats (n2, N0 ...) and Value is the
    ''' number as text without group separators; DateTime masks are date formats and Value is the
    ''' date; other masks keep Value equal to the text.
    ''' </summary>
    Public Class RadMaskedEditBox
        Inherits RadTextEditorBase

        Private _mask As String = ""
        Private _maskType As MaskType = MaskType.None
        Private _value As Object

        Public Sub New()
            MaskedEditBoxElement = New RadMaskedEditBoxElement(InnerTextBox)
            RootElement.AddChild(MaskedEditBoxElement)
            AddHandler InnerTextBox.Leave, Sub(s, e) ParseText()
        End Sub

        Public ReadOnly Property MaskedEditBoxElement As RadMaskedEditBoxElement
        ''' <summary>
        ''' PromptChar is kept but never used. A Standard mask here neither shows prompt characters
        ''' in empty positions nor limits what is typed, as Telerik's masked edit box does.
        ''' </summary>
        Public Property PromptChar As Char = "_"c
        Public Property EnableNullValueInput As Boolean

        Public Property Mask As String
            Get
                Return _mask
            End Get
            Set(value As String)
                _mask = If(value, "")
                If _value IsNot Nothing Then ShowValue()
            End Set
        End Property

        Public Property MaskType As MaskType
            Get
                Return _maskType
            End Get
            Set(value As MaskType)
                _maskType = value
            End Set
        End Property

        Public Property Value As Object
            Get
                ParseText()
                Select Case _maskType
                    Case MaskType.Numeric
                        If _value Is Nothing Then Return ""
                        Return CDec(_value).ToString(CultureInfo.CurrentCulture)
                    Case MaskType.DateTime
                        Return _value
                    Case Else
                        Return Text
                End Select
            End Get
            Set(value As Object)
                If value Is Nothing OrElse value Is DBNull.Value OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                    _value = Nothing
                    Text = ""
                    Exit Property
                End If
                Select Case _maskType
                    Case MaskType.Numeric
                        Dim number As Decimal
                        If Decimal.TryParse(CStr(value), NumberStyles.Any, CultureInfo.CurrentCulture, number) Then _value = number Else _value = Nothing
                    Case MaskType.DateTime
                        _value = CDate(value)
                    Case Else
                        ' Standard, Regex, IP, EMail and TimeSpan masks store the value as given,
                        ' with no check against the mask. Telerik would validate and format such a
                        ' value by its mask.
                        _value = value
                End Select
                ShowValue()
            End Set
        End Property

        Private Sub ShowValue()
            If _value Is Nothing Then
                Text = ""
                Exit Sub
            End If
            Select Case _maskType
                Case MaskType.Numeric
                    ' A "d" mask (whole number) is a format for integers only.
                    If _mask.StartsWith("d", StringComparison.OrdinalIgnoreCase) Then
                        Text = CLng(_value).ToString(_mask, CultureInfo.CurrentCulture)
                    Else
                        Text = CDec(_value).ToString(If(_mask = "", "G", _mask), CultureInfo.CurrentCulture)
                    End If
                Case MaskType.DateTime
                    Text = CDate(_value).ToString(If(_mask = "", "G", _mask), CultureInfo.CurrentCulture)
                Case Else
                    Text = CStr(_value)
            End Select
        End Sub

        ''' <summary>A numeric mask shows its decimals while a number is typed, so the decimal key moves into them.</summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If _maskType = MaskType.Numeric AndAlso (e.KeyCode = Keys.OemPeriod OrElse e.KeyCode = Keys.Decimal) AndAlso
               Not Text.Contains(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
                ParseText()
                If _value IsNot Nothing Then ShowValue()
            End If
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>Reads the typed text back into the value.</summary>
        Private Sub ParseText()
            Dim current = Text.Trim()
            Select Case _maskType
                Case MaskType.Numeric
                    Dim number As Decimal
                    If current = "" Then
                        _value = Nothing
                    ElseIf Decimal.TryParse(current, NumberStyles.Any, CultureInfo.CurrentCulture, number) Then
                        _value = number
                    End If
                Case MaskType.DateTime
                    Dim parsed As Date
                    If current = "" Then
                        _value = Nothing
                    ElseIf Date.TryParseExact(current, _mask, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) OrElse Date.TryParse(current, parsed) Then
                        _value = parsed
                    End If
                Case Else
                    _value = If(current = "", Nothing, Text)
            End Select
        End Sub
    End Class

    Public Enum SizingMode
        None
        RightBottom
        UpDown
        UpDownAndRightBottom
    End Enum

    Public Enum ClockPosition
        HideClock
        ClockBeforeTables
        ClockAfterTables
        ClockAboveTables
    End Enum

    ''' <summary>A button element drawn as a Windows Forms button.</summary>
    Public Class RadButtonElement
        Inherits RadItem

        Public ReadOnly Property BorderElement As New BorderPrimitive
    End Class

    Public Class CalendarStatusElement
        Inherits RadElement

        Public Property IsTextHidden As Boolean

        Public Sub HideText()
            IsTextHidden = True
        End Sub
    End Class

    Public Class RadCalendarElement
        Inherits RadElement

        Public ReadOnly Property CalendarStatusElement As New CalendarStatusElement
    End Class

    ''' <summary>A month calendar with Today and Clear buttons in its footer.</summary>
    Public Class RadCalendar
        Inherits RadControl

        Friend ReadOnly MonthCalendar As New MonthCalendar With {.MaxSelectionCount = 1, .Dock = DockStyle.Top}
        Private ReadOnly _footer As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 28}
        Private ReadOnly _todayNative As New Button With {.Text = "Today", .AutoSize = True}
        Private ReadOnly _clearNative As New Button With {.Text = "Clear", .AutoSize = True}

        Public Sub New()
            Controls.Add(MonthCalendar)
            Controls.Add(_footer)
            _footer.Controls.Add(_todayNative)
            _footer.Controls.Add(_clearNative)
            TodayButton = New RadButtonElement With {.HostControl = _todayNative}
            ClearButton = New RadButtonElement With {.HostControl = _clearNative}
            AddHandler _todayNative.Click, Sub(s, e) TodayButton.PerformClick()
            AddHandler _clearNative.Click, Sub(s, e) ClearButton.PerformClick()
            Size = New Size(MonthCalendar.Width, MonthCalendar.Height + _footer.Height)
        End Sub

        Public ReadOnly Property TodayButton As RadButtonElement
        Public ReadOnly Property ClearButton As RadButtonElement
        Public ReadOnly Property CalendarElement As New RadCalendarElement

        Public Property ShowFooter As Boolean
            Get
                Return _footer.Visible
            End Get
            Set(value As Boolean)
                _footer.Visible = value
            End Set
        End Property

        Public Property FocusedDate As Date
            Get
                Return MonthCalendar.SelectionStart
            End Get
            Set(value As Date)
                If value < MonthCalendar.MinDate OrElse value > MonthCalendar.MaxDate Then Exit Property
                MonthCalendar.SetDate(value)
            End Set
        End Property

        Public Sub RemoveFocusedDate(Optional keepFocused As Boolean = False)
            MonthCalendar.RemoveAllBoldedDates()
        End Sub
    End Class

    ''' <summary>Shows a control in a drop-down under its owner.</summary>
    Public Class PopupControlHost
        Private ReadOnly _dropDown As New ToolStripDropDown With {.Padding = Padding.Empty}

        Public Sub New(content As Control)
            _dropDown.Items.Add(New ToolStripControlHost(content) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = False, .Size = content.Size})
        End Sub

        Public Sub ShowControl(owner As Control)
            _dropDown.Show(owner, New Point(0, owner.Height))
        End Sub

        Public Sub HideControl()
            _dropDown.Close()
        End Sub

        Public ReadOnly Property IsShown As Boolean
            Get
                Return _dropDown.Visible
            End Get
        End Property
    End Class

    Public Class RadDateTimePickerCalendar
        Public Sub New(owner As RadDateTimePickerElement)
            Calendar = New RadCalendar
            TextBoxElement = owner.TextBoxElement
            PopupControl = New PopupControlHost(Calendar)
        End Sub

        Public ReadOnly Property Calendar As RadCalendar
        Public ReadOnly Property TextBoxElement As RadElement
        Public ReadOnly Property PopupControl As PopupControlHost
        ''' <summary>
        ''' These sizing settings are only stored, and the drop-down calendar here cannot be
        ''' resized. Telerik's drop-down can be sized according to them.
        ''' </summary>
        Public Property DropDownSizingMode As SizingMode
        Public Property DropDownMinSize As Size
        Public Property DropDownMaxSize As Size
    End Class

    Public Class RadDateTimePickerElement
        Inherits RadElement

        Private ReadOnly _owner As RadDateTimePicker
        Private _behavior As RadDateTimePickerCalendar

        Public Sub New(owner As RadDateTimePicker, textBox As TextBox, arrowButton As Button)
            _owner = owner
            TextBoxElement = New RadMaskedEditBoxElement(textBox)
            AddChild(TextBoxElement)
            Me.ArrowButton = New RadButtonElement With {.HostControl = arrowButton}
            AddChild(Me.ArrowButton)
        End Sub

        Public ReadOnly Property TextBoxElement As RadMaskedEditBoxElement
        Public ReadOnly Property ArrowButton As RadButtonElement
        ''' <summary>
        ''' ShowTimePicker is stored but never read, so the drop-down only ever holds the calendar.
        ''' In Telerik it adds a time picker to the drop-down.
        ''' </summary>
        Public Property ShowTimePicker As Boolean
        Public Property ShowCurrentTime As Boolean

        Public ReadOnly Property Calendar As RadCalendar
            Get
                Return GetCurrentBehavior().Calendar
            End Get
        End Property

        Public Function GetCurrentBehavior() As RadDateTimePickerCalendar
            If _behavior Is Nothing Then _behavior = New RadDateTimePickerCalendar(Me)
            Return _behavior
        End Function

        Public Property Value As Date?
            Get
                Return _owner.NullableValue
            End Get
            Set(value As Date?)
                _owner.NullableValue = value
            End Set
        End Property

        Public Sub SetToNullValue()
            _owner.NullableValue = Nothing
        End Sub

        Public Sub ResetNullText()
            _owner.ShowValue()
        End Sub
    End Class

    ''' <summary>
    ''' A date picker: a text box showing the date in its format (or NullText when empty) and a
    ''' drop-down calendar. Typed text is read back on leaving or on Enter.
    ''' </summary>
    Public Class RadDateTimePicker
        Inherits RadTextEditorBase

        Private ReadOnly _arrowButton As New Button With {.Text = "▼", .Dock = DockStyle.Right, .Width = 20, .TabStop = False, .FlatStyle = FlatStyle.Flat}
        Private _value As Date?
        Private _format As DateTimePickerFormat = DateTimePickerFormat.Long
        Private _customFormat As String
        Private _isShowing As Boolean

        Public Event ValueChanged As EventHandler

        Public Sub New()
            Controls.Add(_arrowButton)
            DateTimePickerElement = New RadDateTimePickerElement(Me, InnerTextBox, _arrowButton)
            RootElement.AddChild(DateTimePickerElement)
            AddHandler _arrowButton.Click, AddressOf ArrowButton_Click
            AddHandler InnerTextBox.Leave, Sub(s, e) ParseText()
            AddHandler DateTimePickerElement.GetCurrentBehavior().Calendar.MonthCalendar.DateSelected, AddressOf Calendar_DateSelected
        End Sub

        Public ReadOnly Property DateTimePickerElement As RadDateTimePickerElement
        Public Property MinDate As Date = Date.MinValue
        Public Property MaxDate As Date = Date.MaxValue
        ''' <summary>
        ''' CalendarSize is only stored, so the drop-down keeps the MonthCalendar's own size.
        ''' Telerik sizes the drop-down calendar by this value.
        ''' </summary>
        Public Property CalendarSize As Size

        Public Property Format As DateTimePickerFormat
            Get
                Return _format
            End Get
            Set(value As DateTimePickerFormat)
                _format = value
                ShowValue()
            End Set
        End Property

        Public Property CustomFormat As String
            Get
                Return _customFormat
            End Get
            Set(value As String)
                _customFormat = value
                ShowValue()
            End Set
        End Property

        Private ReadOnly Property EffectiveFormat As String
            Get
                Select Case _format
                    Case DateTimePickerFormat.Custom
                        Return If(String.IsNullOrEmpty(_customFormat), "G", _customFormat)
                    Case DateTimePickerFormat.Short
                        Return "d"
                    Case DateTimePickerFormat.Time
                        Return "T"
                    Case Else
                        Return "D"
                End Select
            End Get
        End Property

        Public Property NullableValue As Date?
            Get
                Return _value
            End Get
            Set(value As Date?)
                If value.HasValue Then
                    If value.Value < MinDate Then value = MinDate
                    If value.Value > MaxDate Then value = MaxDate
                End If
                Dim changed = Not Nullable.Equals(_value, value)
                _value = value
                ShowValue()
                If changed Then OnValueChanged(EventArgs.Empty)
            End Set
        End Property

        Public Property Value As Date
            Get
                Return If(_value, MinDate)
            End Get
            Set(value As Date)
                NullableValue = value
            End Set
        End Property

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Friend Sub ShowValue()
            If _isShowing Then Exit Sub
            _isShowing = True
            Try
                InnerTextBox.Text = If(_value.HasValue, _value.Value.ToString(EffectiveFormat), NullText)
            Finally
                _isShowing = False
            End Try
        End Sub

        Private Sub ParseText()
            Dim current = InnerTextBox.Text.Trim()
            If current = "" OrElse current = NullText Then
                NullableValue = Nothing
                Exit Sub
            End If
            Dim parsed As Date
            If Date.TryParseExact(current, EffectiveFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) OrElse
               Date.TryParse(current, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) Then
                NullableValue = parsed
            Else
                ShowValue()
            End If
        End Sub

        ' Typing goes over the shown date as in a mask: digits fill the part under the caret (an empty picker
        ' starts from today), a separator moves to the next part; a full part or a move takes the date when it reads.
        Private _typedPart As Integer = -1
        Private _typed As String = ""

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then ParseText()
            Dim wasEmpty = Not _value.HasValue
            MyBase.OnKeyDown(e)
            ' a key that gave an empty picker its date counts as typed in its first part (a 1 then a 5 is the 15th)
            If wasEmpty AndAlso _value.HasValue AndAlso e.SuppressKeyPress Then
                Dim parts = Provider.Parts()
                _typedPart = 0
                _typed = If(parts.Count = 0, "", InnerTextBox.Text.Substring(parts(0).Item1, parts(0).Item2).TrimStart("0"c))
                SelectPart(0)
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse [ReadOnly] OrElse Char.IsControl(e.KeyChar) Then Exit Sub
            e.Handled = True
            If Not _value.HasValue AndAlso (InnerTextBox.Text.Trim() = "" OrElse InnerTextBox.Text = NullText) Then
                If Not Char.IsDigit(e.KeyChar) Then Exit Sub
                InnerTextBox.Text = Date.Today.ToString(EffectiveFormat)
                _typedPart = -1
            End If
            Dim parts = Provider.Parts()
            Dim index = Math.Max(0, parts.FindLastIndex(Function(p) p.Item1 <= InnerTextBox.SelectionStart))
            If index >= parts.Count Then Exit Sub
            If index <> _typedPart Then _typed = ""
            _typedPart = index
            If Char.IsDigit(e.KeyChar) Then
                Dim part = parts(index)
                _typed = If(_typed.Length >= part.Item2, "", _typed) & e.KeyChar
                InnerTextBox.Text = InnerTextBox.Text.Remove(part.Item1, part.Item2).Insert(part.Item1, _typed.PadLeft(part.Item2, "0"c))
                If _typed.Length = part.Item2 Then TakeTypedDate()
            ElseIf Not Char.IsLetter(e.KeyChar) AndAlso index + 1 < parts.Count Then
                TakeTypedDate()
                _typedPart = index + 1
                _typed = ""
            End If
            SelectPart(_typedPart)
        End Sub

        Private ReadOnly Property Provider As MaskDateTimeProvider
            Get
                Return DirectCast(DateTimePickerElement.TextBoxElement.Provider, MaskDateTimeProvider)
            End Get
        End Property

        Private Sub SelectPart(index As Integer)
            Dim parts = Provider.Parts()
            If index >= 0 AndAlso index < parts.Count Then InnerTextBox.Select(parts(index).Item1, parts(index).Item2)
        End Sub

        Private Sub TakeTypedDate()
            Dim parsed As Date
            If Date.TryParseExact(InnerTextBox.Text.Trim(), EffectiveFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) AndAlso
               parsed >= MinDate AndAlso parsed <= MaxDate Then NullableValue = parsed
        End Sub

        Private Sub ArrowButton_Click(sender As Object, e As EventArgs)
            If [ReadOnly] Then Exit Sub
            Dim behavior = DateTimePickerElement.GetCurrentBehavior()
            If _value.HasValue Then behavior.Calendar.FocusedDate = _value.Value
            behavior.PopupControl.ShowControl(Me)
        End Sub

        Private Sub Calendar_DateSelected(sender As Object, e As DateRangeEventArgs)
            Dim time = If(_value.HasValue, _value.Value.TimeOfDay, TimeSpan.Zero)
            NullableValue = e.Start.Date.Add(time)
            DateTimePickerElement.GetCurrentBehavior().PopupControl.HideControl()
        End Sub
    End Class

    Public Class RadTimePickerElement
        Inherits RadElement

        Private ReadOnly _owner As RadTimePicker

        Public Sub New(owner As RadTimePicker, textBox As TextBox)
            _owner = owner
            ' ChildrenHierarchy(3) is the masked edit box, as the callers expect.
            AddChild(New BorderPrimitive)
            AddChild(New FillPrimitive)
            AddChild(SpinButtonsStackLayout)
            MaskedEditBox = New RadMaskedEditBoxElement(textBox)
            AddChild(MaskedEditBox)
            HostControl = textBox
        End Sub

        Public ReadOnly Property MaskedEditBox As RadMaskedEditBoxElement
        Public ReadOnly Property SpinButtonsStackLayout As New RadElement
        ''' <summary>
        ''' PopupForm is an empty control and no drop-down ever opens. As a result ClockPosition,
        ''' PopupMinSize, HeadersHeight and ButtonPanelHeight, like the picker's own height
        ''' settings, have no effect. Telerik's time picker uses them for the clock and time table
        ''' it opens.
        ''' </summary>
        Public ReadOnly Property PopupForm As New Control
        Public Property Format As String = "HH:mm"
        Public Property NullValue As Date?
        Public Property ButtonPanelHeight As Integer
        Public Property HeadersHeight As Integer
        Public Property ClockPosition As ClockPosition
        Public Property PopupMinSize As Size

        Public Property [ReadOnly] As Boolean
            Get
                Return _owner.ReadOnly
            End Get
            Set(value As Boolean)
                _owner.ReadOnly = value
            End Set
        End Property

        Public Property Value As Date?
            Get
                Return _owner.Value
            End Get
            Set(value As Date?)
                _owner.Value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A time picker: a text box showing the time in the element's Format; typed text is read back
    ''' on leaving or on Enter.
    ''' </summary>
    Public Class RadTimePicker
        Inherits RadTextEditorBase

        Private _value As Date?
        Private _isShowing As Boolean

        Public Event ValueChanged As EventHandler

        Public Sub New()
            TimePickerElement = New RadTimePickerElement(Me, InnerTextBox)
            RootElement.AddChild(TimePickerElement)
            AddHandler InnerTextBox.Leave, Sub(s, e) ParseText()
            AddHandler InnerTextBox.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then ParseText()
        End Sub

        Public ReadOnly Property TimePickerElement As RadTimePickerElement
        Public Property ButtonPanelHeight As Integer
        Public Property HeadersHeight As Integer
        Public Property RowHeight As Integer

        Public Property Value As Date?
            Get
                Return _value
            End Get
            Set(value As Date?)
                Dim changed = Not Nullable.Equals(_value, value)
                _value = value
                ShowValue()
                If changed Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub ShowValue()
            If _isShowing Then Exit Sub
            _isShowing = True
            Try
                InnerTextBox.Text = If(_value.HasValue, _value.Value.ToString(If(String.IsNullOrEmpty(TimePickerElement.Format), "t", TimePickerElement.Format)), NullText)
            Finally
                _isShowing = False
            End Try
        End Sub

        Private Sub ParseText()
            Dim current = InnerTextBox.Text.Trim()
            If current = "" Then
                Value = Nothing
                Exit Sub
            End If
            Dim parsed As Date
            If Date.TryParseExact(current, TimePickerElement.Format, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, parsed) OrElse
               Date.TryParse(current, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, parsed) Then
                Value = If(_value.HasValue, _value.Value.Date, Date.Today).Add(parsed.TimeOfDay)
            Else
                ShowValue()
            End If
        End Sub
    End Class

End Namespace
