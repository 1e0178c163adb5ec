' Builds and holds the controls for the receive-transfer-item editor: header title and subtitle
' labels, a close and a save button, and one required text box with its label. The constructor
' stores the Configuration and creates and styles every control at once, so View can later place
' these same instances in its layout. The save button, the text box and its label are all tied to
' the Transfer Lists security group.
Namespace PickListItem_Received.Editor
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Configuration"

		Private ReadOnly _cfg As Configuration

#End Region

#Region "Property: HeaderTitle/SubTitle Containers"

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region "Property: AppScreenID"

		Public Property AppScreenID As Integer? = 5611

#End Region

#Region "Property: Save/Cancel Buttons"

		Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

		''' <summary>
		''' Both IDs start as Nothing and the constructor never sets them, so they stay empty until
		''' something outside assigns them.
		''' </summary>
		Public Property PickListID As Integer? = Nothing
		Public Property PickListItemID As Integer? = Nothing

		Public Property ItemStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property ItemStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#Region "Constructor"

		Public Sub New(
		  configuration As Configuration
		)

			' Keep Configuration Reference
			_cfg = configuration

			' Setup Default ItemNameTextBox Fields
			' ===============================================================================================================================
			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
			  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(fontSize:=14, isBold:=False, isItalic:=False),
			  .ForeColor = Color.White,
			  .Caption = "Receive Transfer Item"
			}
			' No caption is set here, so the subtitle shows nothing until other code assigns one.
			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
			  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(fontSize:=12, isBold:=False, isItalic:=False),
			  .ForeColor = Color.Yellow
			}
			MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
			  .Name = "CancelButton",
			  .Caption = "&Close",
				.Height = 29,
			  .DefaultTabStop = False
			}
			' Only the save button is flagged as a data action; the close button is not.
			MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
			 .IsDataAction = True,
			  .Caption = "&Save",
				.Height = 29,
			  .DefaultTabStop = False
			}

			' Saving falls under the same Transfer Lists group as the text box and its label.
			MainSaveButton.ControlPermissions.SecurityGroup = "Transfer Lists"
			' The field is required and capped at 75 characters; the asterisk in the label's
			' caption marks the required flag.
			ItemStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
				.Name = "ItemStockLocationNameTextBox",
				.IsRequired = True,
				.MaxLength = 75,
				.Height = 23
			}
			ItemStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
			' Only the text box gets the Hidden design permission type; the label and the save
			' button get just the group.
			ItemStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			ItemStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Caption = "Transfer Item: *"
			}
			ItemStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

		End Sub

#End Region

	End Class
End Namespace
