' Wraps a Telerik time picker in a BaseControl and exposes the chosen time as a nullable TimeSpan
' with the seconds dropped. Setting Value, clearing from the keyboard and seeding an empty picker
' all go through ResetValue and SetValue, which write both the picker and its element. _prevText
' holds a snapshot of the picker's value text, and HasTextChanged compares against it. The Value
' setter refreshes that snapshot, so a change is counted from the last set or the last
' ResetPrevText call. ValueChanged is forwarded only while WFSV.IsSuppressEvents is off.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Controls.TimePickers
Partial Public Class TimePicker
  Inherits BaseControl

#Region " Declarations "

  ''' <summary>
  ''' Snapshot of the picker value's ToString text. HasTextChanged compares the current text against
  ''' it.
  ''' </summary>
  Protected _prevText As String

#End Region 'Declarations

#Region " Events "

  Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
  Public Event EnterKeyPressed(ByVal sender As Object, ByVal e As KeyEventArgs)

#End Region 'Events

#Region " Properties "

  Friend Overrides ReadOnly Property TelerikControl As RadControl
    Get
      Return TelerikTimePicker
    End Get
  End Property

  ''' <summary>
  ''' Reading removes the seconds and milliseconds first. For example, 14:35:42.500 becomes
  ''' 14:35:00. An empty picker returns Nothing.
  ''' </summary>
  Public Property Value As TimeSpan?
    Get
      Dim dateToConvert As DateTime? = TelerikTimePicker.Value

      If dateToConvert.HasValue Then
        Dim newDateTime As DateTime = dateToConvert.Value
        newDateTime = newDateTime.AddSeconds(newDateTime.Second * -1)
        newDateTime = newDateTime.AddMilliseconds(newDateTime.Millisecond * -1)
        dateToConvert = newDateTime
      End If


      Return ConvertDateToTimeSpan(dateToConvert)
    End Get
    Set(ByVal value As TimeSpan?)
      If value.HasValue Then
        ' The picker stores a DateTime, so the TimeSpan is added to today's date. For example,
        ' 09:15 becomes today at 09:15, and a span of a day or more rolls into a later date.
        Me.SetValue(Today.Date.Add(value.Value))
      Else
        ' Clearing goes through ResetValue, which also moves the mask caret to its first editable
        ' item.
        Me.ResetValue(Nothing)
      End If

      ' The snapshot is refreshed after every set, so HasTextChanged reads False until the user
      ' edits the value.
      ResetPrevText()
  End Set
  End Property

  Public Overrides Property BackColor As Color
    Get
      Return TelerikTimePicker.TimePickerElement.BackColor
    End Get
    Set(ByVal value As Color)
      TelerikTimePicker.TimePickerElement.BackColor = value
      ' ChildrenHierarchy(3) is cast as the masked edit box element. Its fill and text box get the
      ' color too, so the whole box shows it. The cast throws if that slot holds another element
      ' type.
      CType(TelerikTimePicker.TimePickerElement.ChildrenHierarchy(3), RadMaskedEditBoxElement).Fill.BackColor = value
      CType(TelerikTimePicker.TimePickerElement.ChildrenHierarchy(3), RadMaskedEditBoxElement).TextBoxItem.BackColor = value
    End Set
  End Property

  Public Overrides Property ForeColor As Color
    Get
      Return TelerikTimePicker.TimePickerElement.ForeColor
    End Get
    Set(ByVal value As Color)
      TelerikTimePicker.TimePickerElement.ForeColor = value
      CType(TelerikTimePicker.TimePickerElement.ChildrenHierarchy(3), RadMaskedEditBoxElement).TextBoxItem.ForeColor = value
    End Set
  End Property

  Public ReadOnly Property HasTextChanged As Boolean
    Get
      ' A null value gives an empty string, so an empty picker matches an empty snapshot.
      Return (TelerikTimePicker.Value.ToString <> _prevText)
    End Get
  End Property

  Public ReadOnly Property PrevText As String
    Get
      Return _prevText
    End Get
  End Property

#End Region 'Properties

#Region " Public Methods "

#End Region 'Public Methods

#Region " Protected Methods "

#End Region 'Protected Methods

#Region " Private Methods "

  Public Sub New()
    InitializeComponent()
    MyBase.TabStop = True
    Me.Dock = DockStyle.Fill
    ' Null handling is set up before Value = Nothing below, and that assignment also fills
    ' _prevText.
    TelerikTimePicker.TimePickerElement.NullValue = Nothing
    TelerikTimePicker.NullText = ""
    ' Shows 24-hour hours and minutes only.
    FormatString = "HH:mm"
    Me.Value = Nothing
    ' The spin buttons are collapsed, so only the keyboard and the mask edit the time.
    TelerikTimePicker.TimePickerElement.SpinButtonsStackLayout.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
    Me.Font = StyleHelper.GetFont(8.25F, False, False)
  End Sub

  Public Sub ResetPrevText()
    _prevText = TelerikTimePicker.Value.ToString()
  End Sub

  Private Sub TelerikTimePicker_Click(sender As Object, e As MouseEventArgs) Handles TelerikTimePicker.Click
    WFSV.LogUserActivity.Invoke($"{Name} Clicked")
  End Sub

  Private Sub TimePicker_ValueChanged(sender As Object, e As EventArgs) Handles TelerikTimePicker.ValueChanged
    If WFSV.IsSuppressEvents = False Then
      RaiseEvent ValueChanged(Me, e)
    End If
  End Sub

  Private Sub TimePicker_KeyDown(sender As Object, e As KeyEventArgs) Handles TelerikTimePicker.KeyDown

    Dim hoursToAdd As Int32

    ' Delete and Backspace clear the whole value instead of editing one part of the mask.
    If {Keys.Delete, Keys.Back}.Contains(e.KeyCode) Then
      e.SuppressKeyPress = True
      Me.ResetValue(Nothing)
    ElseIf {Keys.T}.Contains(e.KeyCode) Then 'add shortcut key to set date to current dateTime
      e.SuppressKeyPress = True
      ' The picker keeps the seconds here, but the Value getter drops them.
      TelerikTimePicker.Value = DateTime.Now
    Else
      ' Digits and arrow keys only seed a value when the picker is empty. Otherwise they reach the
      ' mask as usual.
      If Not TelerikTimePicker.Value.HasValue Then

        If (e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9) OrElse
           (e.KeyCode >= Keys.NumPad0 And e.KeyCode <= Keys.NumPad9) OrElse
           e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then

          e.SuppressKeyPress = True 'added because key pressed value was ending up twice in the hour selection
          If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            hoursToAdd = 1
          ElseIf e.KeyCode <= 57 Then
            hoursToAdd = e.KeyCode - 48
          ElseIf e.KeyCode <= 105 Then
            hoursToAdd = e.KeyCode - 96
          End If

          ' The year 1000 date only carries the time. A 7 key press ends up as Value 07:00.
          Me.ResetValue(New DateTime(1000, 1, 1, hoursToAdd, 0, 0))
        End If

      End If
    End If

    End Sub

    Private Sub ResetValue(Optional ByVal newValue As DateTime? = Nothing)
    ' Moves the caret back to the first editable item (the hours) before the new value is written.
    CType(TelerikTimePicker.TimePickerElement.MaskedEditBox.Provider, MaskDateTimeProvider).SelectFirstEditableItem()
    SetValue(newValue)
  End Sub

  Private Sub SetValue(ByVal value As DateTime?)
    TelerikTimePicker.Value = value
    TelerikTimePicker.TimePickerElement.Value = value
  End Sub

  Private Function ConvertDateToTimeSpan(input As DateTime?) As TimeSpan?
    Dim returnValue As TimeSpan?
    Try

      If input.HasValue Then
        Dim timeOfDayValue As TimeSpan = input.Value.TimeOfDay
        ' Subtracting the seconds component drops the seconds. For example, 14:35:42 is 52542 s,
        ' minus 42 gives 52500 s, which is 14:35:00. Any exception returns Nothing.
        returnValue = TimeSpan.FromSeconds(timeOfDayValue.TotalSeconds - timeOfDayValue.Seconds)
      Else
        returnValue = Nothing
      End If

    Catch ex As Exception
      returnValue = Nothing
    End Try

    Return returnValue

  End Function

#End Region 'Private Methods

#Region " Methods "

  Public Overrides Sub ApplyFullAccess()
    MyBase.ApplyFullAccess()

    ' The picker, its element and the inner text box each have their own ReadOnly flag, so all
    ' three are unlocked.
    TelerikTimePicker.ReadOnly = False
    TelerikTimePicker.TimePickerElement.ReadOnly = False

    CType(TelerikTimePicker.TimePickerElement.ChildrenHierarchy(3), RadMaskedEditBoxElement).TextBoxItem.ReadOnly = False

    TelerikTimePicker.BackColor = Color.White

  End Sub

  Public Overrides Sub ApplyReadOnly()
    MyBase.ApplyReadOnly()

    ' Locks the same three layers as ApplyFullAccess and greys the background.
    TelerikTimePicker.ReadOnly = True
    TelerikTimePicker.TimePickerElement.ReadOnly = True

    CType(TelerikTimePicker.TimePickerElement.ChildrenHierarchy(3), RadMaskedEditBoxElement).TextBoxItem.ReadOnly = True

    TelerikTimePicker.BackColor = Color.LightGray

  End Sub

#End Region 'Methods

End Class
End Namespace
