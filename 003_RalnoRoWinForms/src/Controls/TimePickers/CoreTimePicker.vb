' Hides the picker's Value behind a Friend property whose setter also writes Text, using the
' element's Format when one is set, otherwise default formatting, or an empty string for no value.
Imports Telerik.WinControls.UI

Namespace Controls.TimePickers
	Public Class CoreTimePicker
		Inherits RadTimePicker

		Friend Shadows Property Value As DateTime?
			Get
				Return MyBase.Value
			End Get
			Set(value As DateTime?)
				MyBase.Value = value
				If value.HasValue AndAlso Not String.IsNullOrEmpty(Me.TimePickerElement.Format) Then
					Me.Text = value.Value.ToString(Me.TimePickerElement.Format)
				Else
					If value.HasValue Then
						Me.Text = value.ToString()
					Else
						Me.Text = String.Empty
					End If
				End If
			End Set
		End Property


	End Class

End Namespace
