' Builds the header labels, the three pane buttons and six combo boxes with their captions for the
' client price editor, all in one constructor call. It exposes them as properties so the host
' screen can place and bind them. Each combo box and its label, plus the Save and Delete buttons,
' is tagged with the same "Client Prices" security group, and each combo box also gets a Visible
' design permission. Layout direction comes from two fixed read-only orientations. The nullable ID
' and flag properties start empty until a caller assigns them.
Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons

Namespace ClientPrice.Editor

Public Class Fields : Implements IFields

	''' <summary>
	''' Configuration handed to the constructor and kept for the life of the instance; the
	''' constructor only stores it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	' ----------------------------------------
	' TAB Layout/Font Configuration
	' ----------------------------------------
	Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
	''' <summary>
	''' The constructor never creates this label, so it stays Nothing until a caller assigns one,
	''' and any code that reads it must handle Nothing.
	''' </summary>
	Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label
	''' <summary>
	''' Starts with a fixed screen number, but it has a setter, so a caller can replace it or set it
	''' to Nothing.
	''' </summary>
	Public Property AppScreenID() As Integer? = 5863
	''' <summary>
	''' Fixed value with no setter, so every instance reports Horizontal, and changing the layout
	''' means editing this getter.
	''' </summary>
	Public ReadOnly Property GridOrientation() As System.Windows.Forms.Orientation
		Get
			Return System.Windows.Forms.Orientation.Horizontal
		End Get
	End Property

	Public ReadOnly Property EditPanelOrientation() As System.Windows.Forms.Orientation
		Get
			Return System.Windows.Forms.Orientation.Vertical
		End Get
	End Property


	' ----------------------------------------
	' Main Field Properties
	' ----------------------------------------

	' MAIN: Common Pane Save Buttons  
	Public Property MainSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainDeleteButton() As RalnoRo.WinForms.Controls.Buttons.Button

	' Main Screen (Grid) Parent ID
	Public Property ClientPriceID() As Integer? = Nothing

	' ----------------------------------------
	' Parameter/Dependent Fields
	' ----------------------------------------
	Public Property HasSmartMeterGroup() As Boolean? = Nothing

	' Parameter DDLB Definitions
	Public Property AssetTypeIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	''' <summary>
	''' Each combo box has a paired label property; the constructor builds each pair together and
	''' tags both with the same security group.
	''' </summary>
	Public Property AssetTypeIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

	Public Property ClientIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property ClientIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

	Public Property HazardGroupIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property HazardGroupIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

	Public Property InvoiceLineTypeIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property InvoiceLineTypeIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

	Public Property SmartMeterGroupIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property SmartMeterGroupIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

	Public Property AssetModelIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property AssetModelIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label


	''' <summary>
	''' Creates the controls in a fixed order: header labels, then Close, Save and Delete, then the
	''' six combo and label pairs. Nothing is added to a parent here, so the host decides placement.
	''' </summary>
	Public Sub New(ByVal configuration As Configuration)

		_cfg = configuration

		' Header Panel Label Configuration (if applicable)
		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
			.ForeColor = Drawing.Color.White,
			.Caption = "Client Price Definition"
		}
		' The subtitle gets a font and color, but no caption is assigned here, so its text must be
		' set elsewhere.
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
			.ForeColor = Drawing.Color.Yellow
		}


		' --------------------------------------------------------------------------------------------
		' Parameter/Filter Fields
		' --------------------------------------------------------------------------------------------

		' Common Pane Save Buttons  --------------------------------------------------------------------
		MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
				}
		' Save and Delete are flagged IsDataAction and tagged with the security group, while Close
		' is neither. Close is the only button given a Name.
		MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
						.IsDataAction = True,
						.Caption = "&Save",
						.Height = 29,
						.DefaultTabStop = False
						}
		MainSaveButton.ControlPermissions.SecurityGroup = "Client Prices"

		MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
					.IsDataAction = True,
					.Caption = "&Delete",
					.Height = 29,
					.DefaultTabStop = False
					}
		' The "Client Prices" literal appears fourteen times in this constructor, and all of them
		' must stay identical to keep these controls in one group.
		MainDeleteButton.ControlPermissions.SecurityGroup = "Client Prices"
		' -------------------------------------------------------------------------------------------------


		' Supplemental Pane -------------------------------------------------------------------------------
		AssetTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDComboBox", .Height = 23}
		' Combo boxes get both a security group and a Visible design permission type, while their
		' labels get only the group.
		AssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		AssetTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		AssetTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Asset Type:"}
		AssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		' Only the client and invoice line type combo boxes set IsRequired, and only their
		' captions end in an asterisk, so making another field required means changing both.
		ClientIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDComboBox", .IsRequired = True, .Height = 23}
		ClientIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		ClientIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Client: *"}
		ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		HazardGroupIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HazardGroupIDComboBox", .Height = 23}
		HazardGroupIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		HazardGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		HazardGroupIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "OR Hazard Group:"}
		HazardGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		InvoiceLineTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "InvoiceLineTypeIDComboBox", .IsRequired = True, .Height = 23}
		InvoiceLineTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		InvoiceLineTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		InvoiceLineTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Invoice Line Type: *"}
		InvoiceLineTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		' This combo box is created whatever HasSmartMeterGroup holds, because the constructor
		' never reads that flag.
		SmartMeterGroupIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SmartMeterGroupIDComboBox", .Height = 23}
		SmartMeterGroupIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		SmartMeterGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		SmartMeterGroupIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Smart Meter Group:"}
		SmartMeterGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		AssetModelIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDComboBox", .Height = 23}
		AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Client Prices"
		AssetModelIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		AssetModelIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "OR Asset Model:"}
		AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Prices"


		' Supplemental Pane -------------------------------------------------------------------------------


	End Sub

End Class
End Namespace
