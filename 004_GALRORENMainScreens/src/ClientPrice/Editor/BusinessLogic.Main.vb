' Decides whether the Save, Cancel and Delete buttons are usable, based on the binder's dirty
' flag, field validity and whether a ClientPriceID exists. It also defines validity as having both
' a client and an invoice line type selected.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace ClientPrice.Editor
	Partial Public Class BusinessLogic
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				Static wasDirty As Boolean
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim wasValid As Boolean = True
				If Not Main_IsValid() Then wasValid = False
				If isDirty <> wasDirty Then
					wasDirty = isDirty
				End If
				' Save is enabled only when there are unsaved changes and the fields are valid;
				' for example, a dirty form with no client selected keeps Save disabled.
				If isDirty AndAlso wasValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
				End If
				If isDirty Then
					.MainCancelButton.Caption = "&Cancel"
				Else
					.MainCancelButton.ResetCaption()
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update
				' Delete needs an existing record, because a new entry has no ClientPriceID.
				If .ClientPriceID IsNot Nothing Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Update
				Else
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
				End If
			End With

		End Sub

		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .ClientIDComboBox.SelectedValue.HasValue Then Return False
				If Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then Return False
				Return True
			End With
		End Function
	End Class
End Namespace
