' Builds the controls and plain values for the asset type dialog, with their styling, captions and
' security settings, and holds them for the other classes, which reach them through
' Configuration.Fields. The header labels, save and close buttons, current-type box and required
' new-type combo are all created once in the constructor. DataBinder fills their values and
' Controller attaches their events.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports System.Drawing
Imports GALROREN.Common.DAL.Framework

Namespace Asset_TypeUpdate.Editor
	Public Class Fields
		Implements IFields
		Private ReadOnly _cfg As Configuration
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		Public Property HeaderPanelUserInfoLabel As Label
		Public Property AppScreenID As Integer? = 5827
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

#Region "Fields"
		''' <summary>
		''' These are data values rather than controls. AssetID is set from the spawn parameters or
		''' a save result, and AssetSerialNo is shown as the header subtitle.
		''' </summary>
		Public Property AssetID As Integer? = Nothing
		Public Property AssetSerialNo As String = Nothing
		Public Property NewAssetTypeName As String = Nothing
#End Region

#Region "Controls"
		Public Property AssetTypeNameTextBox_Label As Label
		Public Property AssetTypeNameTextBox As NonMaskedTextBox
		Public Property NewAssetTypeIDComboBox_Label As Label
		Public Property NewAssetTypeIDComboBox As ComboBox
#End Region
#Region "Constructor"
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Change Asset Type"}
			HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' Configuration.IsCancelButtonActive compares against the name "CancelButton", so the
			' two must stay in step.
			MainCancelButton = New Button() With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
			MainSaveButton = New Button() With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
			' The save button, inputs and their labels all use the "Asset Type Update" group, the
			' one Configuration.Initialise checks for Denied before building the screen.
			MainSaveButton.ControlPermissions.SecurityGroup = "Asset Type Update"
			AssetTypeNameTextBox = New NonMaskedTextBox() With {.Name = "AssetTypeNameTextBox", .Height = 23}
			AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Asset Type Update"
			' The current type gets Read design permission, while the new-type combo below gets
			' Full, so the combo is the only input with Full design permission.
			AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
			AssetTypeNameTextBox_Label = New Label() With {.Caption = "Current Asset Type:"}
			AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Type Update"
			NewAssetTypeIDComboBox = New ComboBox() With {.Name = "NewAssetTypeIDComboBox", .IsRequired = True, .Height = 23}
			NewAssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Asset Type Update"
			NewAssetTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			NewAssetTypeIDComboBox_Label = New Label() With {.Caption = "New Asset Type: *"}
			NewAssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Type Update"
		End Sub
#End Region


	End Class
End Namespace
