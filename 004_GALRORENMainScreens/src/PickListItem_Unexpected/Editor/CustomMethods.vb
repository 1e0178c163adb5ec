' Makes Enter in the item text box act as the save button for the unexpected-item editor.
' PostInitialise must run for the handler to be attached, and a key press saves only when the data
' binder reports changes.
Imports GALROREN.Common.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls

Namespace PickListItem_Unexpected.Editor
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As ICustomMethodResult

			With _cfg.Fields
				' Removing before adding keeps a single handler attached even if PostInitialise
				' runs more than once.
				RemoveHandler .ItemStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
				AddHandler .ItemStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
				Return New CustomMethodSuccess
			End With
		End Function

		Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)

			With _cfg.Fields
				If _cfg.DataBinder.IsDirty Then .MainSaveButton.ButtonControl.PerformClick()
			End With

		End Sub

	End Class
End Namespace
