' Date-only variant of DateTimePicker: its constructor sets HasTime to False.
Namespace Controls.DateTimePickers
Public Class DatePicker
    Inherits RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker

    Public Sub New()
        HasTime = False
    End Sub

End Class
End Namespace
