' Wires the control events to BusinessLogic handlers when constructed, so Fields and BusinessLogic
' must already exist, as Configuration.Initialise creates them first.
Namespace Asset_StocktakeSimple.Selector
	Public Class Controller
		Sub New(config As Configuration)
			With config
				AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
				' Pressing Enter runs the same handler as leaving the box, and that handler
				' refreshes the grid only when the text has changed.
				AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			End With
		End Sub
	End Class
End Namespace
