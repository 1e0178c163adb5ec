' Handles the client price editor's Save, Cancel and Delete buttons. Saving goes through the data
' binder and then either closes the dialog or reloads the screen, using the dialog's DialogResult
' or the configuration's Refresh. Save stops early if the button lacks Update permission or if
' Main_PreSave fails.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace ClientPrice.Editor
	Partial Public Class BusinessLogic
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim ok2go As Boolean = True
			Dim saveResult As Boolean
			With _cfg.Fields
				' KeyDown's Alt+S shortcut calls this handler with Nothing arguments, so this
				' check gates both the button and the keyboard path.
				If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then Exit Sub
				If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

				saveResult = _cfg.DataBinder.Main_Save()
				If saveResult And ok2go Then
					' After a successful save, close-on-save ends the dialog with OK. Otherwise,
					' unless reset-on-save is set, the saved ClientPriceID goes into the spawn
					' parameters and the screen reinitialises with it.
					If _cfg.IsCloseOnSave Then
						CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
					Else
						If Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.SpawnParameters.ClientPriceID = .ClientPriceID
							_cfg.Refresh()
						End If
					End If
				End If
				' Reset-on-save also reinitialises, but without copying ClientPriceID into the
				' spawn parameters.
				If saveResult And ok2go AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
				CType(_cfg.DialogForm, System.Windows.Forms.Form).Close()
			End With
		End Sub

		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' The dialog closes with OK only when the binder reports that the delete
				' succeeded.
				If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = Windows.Forms.DialogResult.Yes Then
					If _cfg.DataBinder.Delete Then
						CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK
					End If
				End If
			End With
		End Sub


	End Class
End Namespace
