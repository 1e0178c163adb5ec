' Builds the controls, caption labels and header elements for an "Add Stock Cage" screen and
' exposes each one as a public property. It also holds nullable state values, such as record IDs
' and requirement flags, which all start as Nothing. The constructor creates every control here
' except HeaderPanelUserInfoLabel. Each input and its caption label are tied to the same "Stock
' Cage Add" security group, and each input also gets a disabled design permission. Two inputs are
' hidden depending on the running application instance. Consumers read the properties after New
' returns, and there is no further setup step in this class.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces.DataAccessLayer
Imports RalnoRo.WinForms.ControlExtensions
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Main.Common.Helpers
''' <summary>
''' The controls and extenders for the <see cref="Editor"/> are defined in here
''' </summary>
Namespace StockLocation_StockCage.Editor
''' <summary>
''' Implements IFields, so the editor can work with this object through that interface. In the shown
''' code its only behaviour is building controls in New.
''' </summary>
Public Class Fields
	Implements IFields
	''' <summary>
	''' Configuration passed to New and kept for the object's lifetime. It is ReadOnly, so it cannot
	''' be replaced after construction.
	''' </summary>
	Private ReadOnly _cfg As Configuration
#Region " Variables "
#Region " Header "
	Public Property HeaderPanelTitleLabel As Label
	Public Property HeaderPanelSubTitleLabel As Label
	''' <summary>
	''' The constructor does not create this label, so it stays Nothing until a caller assigns one.
	''' Code that uses it has to allow for Nothing.
	''' </summary>
	Public Property HeaderPanelUserInfoLabel As Label
#End Region

#Region " Properties "
	''' <summary>
	''' Screen identifier preset to a fixed value. Because it is a writable Integer?, a caller may
	''' override it or clear it to Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 4661
	Public Property MainCancelButton As Button
	Public Property MainSaveButton As Button

	''' <summary>
	''' IDs are Integer? and start as Nothing, which means "not supplied yet". Nothing is distinct
	''' from zero, so code should test HasValue rather than compare with 0.
	''' </summary>
	Public Property StockCageStockLocationID As Integer? = Nothing
	Public Property StockLocationID As Integer? = Nothing
	Public Property ClientID As Integer? = Nothing
	''' <summary>
	''' Requirement flags are tri-state Boolean? values. Nothing means undetermined and is distinct
	''' from an explicit False, so a reader must decide how to treat Nothing rather than assume
	''' False.
	''' </summary>
	Public Property IsAssetStatusReq As Boolean? = Nothing
	Public Property IsAssetTypeReq As Boolean? = Nothing
	Public Property IsConsignmentClientReq As Boolean? = Nothing
	Public Property IsFailureCategoryReq As Boolean? = Nothing
	Public Property IsServiceContractReq As Boolean? = Nothing
	Public Property IsGasRegulator As Boolean? = Nothing
	Public Property IsAllCriticalFailWithWarranty As Boolean? = Nothing
	Public Property IsCheckedInServiceContractReq As Boolean? = Nothing
#End Region

#Region "Controls"


	''' <summary>
	''' Every input has a matching _Label property, and both are created together in New with the
	''' same security group. When adding or removing a field, keep the pair and its permission
	''' settings together.
	''' </summary>
	Public Property AssetTypeIDComboBox As ComboBox

	Public Property AssetTypeIDComboBox_Label As Label

	Public Property ConsignmentClientIDComboBox As ComboBox

	Public Property ConsignmentClientIDComboBox_Label As Label

	Public Property IsInternalCheckBox As CheckBox

	Public Property IsInternalCheckBox_Label As Label

	Public Property IsStockCageForeignAssetCheckBox As CheckBox

	Public Property IsStockCageForeignAssetCheckBox_Label As Label

	Public Property IsStockCageRepatriationCheckBox As CheckBox

	Public Property IsStockCageRepatriationCheckBox_Label As Label

	''' <summary>
	''' Integer-typed masked input. Its range, length and format are set in New.
	''' </summary>
	Public Property LayerCountTextBox As MaskedNumericTextBox(Of Integer)

	Public Property LayerCountTextBox_Label As Label

	Public Property LocationIDComboBox As ComboBox

	Public Property LocationIDComboBox_Label As Label

	Public Property StockCageFailureCategoryIDComboBox As ComboBox

	Public Property StockCageFailureCategoryIDComboBox_Label As Label

	Public Property StockCageOwnerClientIDComboBox As ComboBox

	Public Property StockCageOwnerClientIDComboBox_Label As Label

	Public Property StockCageReturnReasonIDComboBox As ComboBox

	Public Property StockCageReturnReasonIDComboBox_Label As Label

	''' <summary>
	''' Free-text input rather than a ComboBox, so the parent location is held as a name and not as
	''' an ID.
	''' </summary>
	Public Property ParentStockLocationNameTextBox As NonMaskedTextBox

	Public Property ParentStockLocationNameTextBox_Label As Label

	Public Property StockCageAssetModelIDComboBox As ComboBox

	Public Property StockCageAssetModelIDComboBox_Label As Label

	Public Property StockCageAssetStatusIDComboBox As ComboBox

	Public Property StockCageAssetStatusIDComboBox_Label As Label

	Public Property StockCageServiceContractIDComboBox As ComboBox

	Public Property StockCageServiceContractIDComboBox_Label As Label

	Public Property StockCageModelGroupIDComboBox As ComboBox

	Public Property StockCageModelGroupIDComboBox_Label As Label


#End Region

	''' <summary>
	''' Each field is built by the same independent block: create the control, set its security
	''' group, set the disabled design permission, then create its label with the same group. A new
	''' field can be added as one more block of that shape without reordering the others.
	''' </summary>
	Public Sub New(configuration As Configuration)
		_cfg = configuration

		' The title caption is fixed to "Add Stock Cage" with a larger font argument than the
		' subtitle (14 against 12). The subtitle gets only its font and yellow colour here, so its
		' text has to be set by a caller.
		HeaderPanelTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White,
			.Caption = "Add Stock Cage"}
		HeaderPanelSubTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
			.ForeColor = Color.Yellow}

		' Cancel gets a Name but is not tied to the "Stock Cage Add" group, unlike Save. Both
		' buttons have DefaultTabStop set to False and a height of 29, against 23 for the inputs.
		MainCancelButton = New Button() With {.Name = "CancelButton",
			.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
		' Save is flagged as a data action and shares the "Stock Cage Add" group with every field.
		' Access to saving and to the inputs therefore hangs on one group name, and renaming it
		' means changing every occurrence in New.
		MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup = "Stock Cage Add"

		AssetTypeIDComboBox = New ComboBox() With {.Name = "AssetTypeIDComboBox", .Height = 23}
		AssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		' The disabled design permission is applied to inputs only. Labels receive the security
		' group but no design permission type.
		AssetTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		AssetTypeIDComboBox_Label = New Label() With {.Caption = "Asset Type:"}
		AssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		ConsignmentClientIDComboBox = New ComboBox() With {.Name = "ConsignmentClientIDComboBox", .Height = 23}
		ConsignmentClientIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		ConsignmentClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		ConsignmentClientIDComboBox_Label = New Label() With {.Caption = "Consignment Client:"}
		ConsignmentClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		IsInternalCheckBox = New CheckBox() With {.Name = "IsInternalCheckBox", .Height = 23}
		IsInternalCheckBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		IsInternalCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		IsInternalCheckBox_Label = New Label() With {.Caption = "Internal Use Only?:"}
		IsInternalCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		IsStockCageForeignAssetCheckBox = New CheckBox() With {.Name = "IsStockCageForeignAssetCheckBox", .Height = 23}
		IsStockCageForeignAssetCheckBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		IsStockCageForeignAssetCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		' When the running app instance is SG, the foreign asset checkbox gets an invisible
		' app-instance permission. Its label is not given one and only receives the security
		' group.
		If APSV.AppInstance = Enums.DBAppInstance.SG Then
			IsStockCageForeignAssetCheckBox.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
		End If
		IsStockCageForeignAssetCheckBox_Label = New Label() With {.Caption = "Foreign Assets?:"}
		IsStockCageForeignAssetCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		IsStockCageRepatriationCheckBox = New CheckBox() With {.Name = "IsStockCageRepatriationCheckBox", .Height = 23}
		IsStockCageRepatriationCheckBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		IsStockCageRepatriationCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		IsStockCageRepatriationCheckBox_Label = New Label() With {.Caption = "Repat Assets?:"}
		IsStockCageRepatriationCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		' Required whole-number field. MinValue 0 rules out negatives, MaxValue caps the stored
		' value, and MaxLength limits typing to nine characters. The "d0" format shows the integer
		' as plain digits with no group separators, for example 1500 rather than 1,500.
		LayerCountTextBox = New MaskedNumericTextBox(Of Integer) _
			With {.Name = "LayerCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "d0", .Height = 23}
		LayerCountTextBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		LayerCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		LayerCountTextBox_Label = New Label() With {.Caption = "No of Layers: *"}
		LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		' This is one of three required inputs, along with LayerCountTextBox and
		' ParentStockLocationNameTextBox. Each sets IsRequired = True and has a label caption
		' ending in " *", so keep the flag and the asterisk in step when changing which fields are
		' mandatory.
		LocationIDComboBox = New ComboBox() With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
		LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		LocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		LocationIDComboBox_Label = New Label() With {.Caption = "Location: *"}
		LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageFailureCategoryIDComboBox = New ComboBox() With {.Name = "StockCageFailureCategoryIDComboBox", .Height = 23}
		StockCageFailureCategoryIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageFailureCategoryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageFailureCategoryIDComboBox_Label = New Label() With {.Caption = "Failure Category:"}
		StockCageFailureCategoryIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageOwnerClientIDComboBox = New ComboBox() With {.Name = "StockCageOwnerClientIDComboBox", .Height = 23}
		StockCageOwnerClientIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageOwnerClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageOwnerClientIDComboBox_Label = New Label() With {.Caption = "Owner:"}
		StockCageOwnerClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageReturnReasonIDComboBox = New ComboBox() With {.Name = "StockCageReturnReasonIDComboBox", .Height = 23}
		StockCageReturnReasonIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageReturnReasonIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		' Follows the same pattern as the foreign asset checkbox, but keyed on PC and applied to
		' the return reason combo. Again, the label gets no app-instance permission. Under any
		' other instance neither conditional runs, and AppInstancePermissionType is left as the
		' control set it.
		If APSV.AppInstance = Enums.DBAppInstance.PC Then
			StockCageReturnReasonIDComboBox.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
		End If
		StockCageReturnReasonIDComboBox_Label = New Label() With {.Caption = "Return Reason:"}
		StockCageReturnReasonIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		' Required text input limited to 75 characters. Its label marks it as mandatory with " *".
		ParentStockLocationNameTextBox = New NonMaskedTextBox _
			With {.Name = "ParentStockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
		ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		ParentStockLocationNameTextBox_Label = New Label() With {.Caption = "Stock Location/Handling Unit: *"}
		ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageAssetModelIDComboBox = New ComboBox() With {.Name = "StockCageAssetModelIDComboBox", .Height = 23}
		StockCageAssetModelIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageAssetModelIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageAssetModelIDComboBox_Label = New Label() With {.Caption = "Model:"}
		StockCageAssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageAssetStatusIDComboBox = New ComboBox() With {.Name = "StockCageAssetStatusIDComboBox", .Height = 23}
		StockCageAssetStatusIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageAssetStatusIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageAssetStatusIDComboBox_Label = New Label() With {.Caption = "Asset Status:"}
		StockCageAssetStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		StockCageServiceContractIDComboBox = New ComboBox() With {.Name = "StockCageServiceContractIDComboBox", .Height = 23}
		StockCageServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageServiceContractIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageServiceContractIDComboBox_Label = New Label() With {.Caption = "Service Contract:"}
		StockCageServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"

		' The last field follows the four-step block with no app-instance condition, like every
		' input other than the foreign asset checkbox and the return reason combo.
		StockCageModelGroupIDComboBox = New ComboBox() With {.Name = "StockCageModelGroupIDComboBox", .Height = 23}
		StockCageModelGroupIDComboBox.ControlPermissions.SecurityGroup = "Stock Cage Add"
		StockCageModelGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		StockCageModelGroupIDComboBox_Label = New Label() With {.Caption = "Model Group:"}
		StockCageModelGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Add"
	End Sub

#Region "Screen Methods"


#End Region

#End Region

End Class
End Namespace
