' Creates and styles the notes editor's controls: the header title and subtitle, a close button,
' and a multi-line notes box with its label. It also holds the ID and full name of the item being
' shown. Configuration builds one instance, and the other classes reach controls and values
' through it.
Imports RalnoRo

Namespace AssetServiceItem_Notes.Editor

	Public Class Fields
		Implements WinForms.Interfaces.IFields

		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label

		Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label

		Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label

		Public Property AppScreenID As Integer? = 5378 'AssetServiceItem_Notes.Editor

		Public Property AssetServiceItemFullName As String = Nothing
		Public Property AssetServiceItemID As Integer? = Nothing
		Public Property MainCancelButton As WinForms.Controls.Buttons.Button
		Public Property NotesTextBox_Label As WinForms.Controls.Labels.Label
		Public Property NotesTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
				.Font = WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
				.ForeColor = Color.White,
				.Caption = "Processing Notes"
			}
			HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
				.Font = WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
				.ForeColor = Color.Yellow
			}
			' Configuration.IsCancelButtonActive tests for the Name CancelButton. The C in the
			' caption matches the Alt+C shortcut that BusinessLogic.KeyDown handles.
			MainCancelButton = New WinForms.Controls.Buttons.Button With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
			}
			NotesTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "NotesTextBox",
				.IsMultiLine = True,
				.Height = 23
			}
			' Notes are designed as read-only under the Assets security group.
			' ApplyInitialPermissions applies the permissions to the box and its label.
			NotesTextBox.ControlPermissions.SecurityGroup = "Assets"
			NotesTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.[ReadOnly]
			NotesTextBox_Label = New WinForms.Controls.Labels.Label With {
				.Caption = "Notes:"
			}
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Assets"
		End Sub

	End Class
End Namespace
