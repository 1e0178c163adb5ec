' Builds the controls for a "Destroy Asset" editor screen: two header labels, the Close and Save
' buttons, and three input rows for the serial number, the SIM IMEI number and the SIM recovered
' answer, each with a caption label. The constructor creates and styles every control it builds.
' It puts each of them except the header labels and the Close button in the "Destruction" security
' group. The nullable record properties start empty except AppScreenID, and callers fill them in.
Option Explicit On
Imports GALROREN.Common.DAL.Interfaces
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common

Namespace SalesOrderLine_Destruction.Editor
Public Class Fields
	Implements IFields

	''' <summary>
	''' Configuration passed to the constructor and kept for the life of the instance.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Property HeaderPanelTitleLabel As Label
	Public Property HeaderPanelSubTitleLabel As Label
	Public Property HeaderPanelUserInfoLabel As Label
	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button

	''' <summary>
	''' Starts as 5868, while the other record values start as Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 5868
	Public Property AssetID As Integer? = Nothing
	Public Property IsSIMRecoveryAtDestruction As Boolean? = Nothing
	Public Property SalesOrderLineID As Integer? = Nothing
	Public Property StockCageStockLocationName As String = Nothing

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		HeaderPanelTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White,
			.Caption = "Destroy Asset"
		}
		HeaderPanelSubTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(12, False, False),
			.ForeColor = Color.Yellow
		}
		MainCancelButton = New Button() With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainSaveButton = New Button() With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False
		}
		' Only Save, not Close, joins the "Destruction" group, so its permissions follow that
		' group.
		MainSaveButton.ControlPermissions.SecurityGroup = "Destruction"

		AssetSerialNoTextBox = New NonMaskedTextBox() With {
			.Name = "AssetSerialNoTextBox",
			.MaxLength = 25,
			.Height = 23
		}
		AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Destruction"
		' Each input control gets design permission type Enabled in addition to the group, while
		' its caption label gets only the group.
		AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

		AssetSerialNoTextBox_Label = New Label() With {
			.Caption = "Serial No:"
		}
		AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Destruction"

		SIMIMEINoTextBox = New NonMaskedTextBox() With {
			.Name = "SIMIMEINoTextBox",
			.MaxLength = 25,
			.Height = 23
		}
		SIMIMEINoTextBox.ControlPermissions.SecurityGroup = "Destruction"
		SIMIMEINoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

		SIMIMEINoTextBox_Label = New Label() With {
			.Caption = "SIM IMEI No:"
		}
		SIMIMEINoTextBox_Label.ControlPermissions.SecurityGroup = "Destruction"

		' No items are added to the combo box here.
		SIMRecoveredYNAnswerIDComboBox = New ComboBox() With {
			.Name = "SIMRecoveredYNAnswerIDComboBox",
			.Height = 23
		}
		SIMRecoveredYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Destruction"
		SIMRecoveredYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

		SIMRecoveredYNAnswerIDComboBox_Label = New Label() With {
			.Caption = "SIM Recovered?:"
		}
		SIMRecoveredYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Destruction"

	End Sub

	''' <summary>
	''' These control properties are declared after the constructor but are all assigned inside it.
	''' </summary>
	Public Property AssetSerialNoTextBox_Label As Label
	Public Property AssetSerialNoTextBox As NonMaskedTextBox
	Public Property SIMIMEINoTextBox_Label As Label
	Public Property SIMIMEINoTextBox As NonMaskedTextBox
	Public Property SIMRecoveredYNAnswerIDComboBox_Label As Label
	Public Property SIMRecoveredYNAnswerIDComboBox As ComboBox
End Class
End Namespace
