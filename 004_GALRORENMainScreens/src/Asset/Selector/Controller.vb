' Attaches BusinessLogic handlers to the dialog's controls when the Controller is built. Both
' Validated and the Enter key use the same search handler, and its changed-text check keeps the
' grid from reloading twice.
Namespace Asset.Selector
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
			AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click

			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
		End With
	End Sub

End Class
End Namespace
