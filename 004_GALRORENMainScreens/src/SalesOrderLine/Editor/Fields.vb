' Builds the control set for a consignment asset editor screen: a header title and subtitle, Close
' and Save buttons, two text boxes and six combo boxes each paired with a caption label, plus
' nullable keys for the record being edited. Every control is created in the constructor, so the
' properties hold ready-made controls as soon as an instance exists. The Save button, every input
' and every input label are tagged with the same security group string, and each input also gets
' the Editable design permission type. The configuration passed in is kept in a read-only field
' for the life of the instance.
Imports System
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrderLine.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Assigned once in the constructor and never reassigned, so it always refers to the
    ''' configuration the instance was built with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here, while the subtitle below is left without a caption, so
        ' it shows nothing until something assigns one.
        HeaderPanelTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Consignment Asset"
        }

        ' Yellow at size 12 sets the subtitle apart from the white size-14 title.
        HeaderPanelSubTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }


        ' Both buttons share a height of 29 and have DefaultTabStop turned off.
        MainCancelButton = New Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' IsDataAction is set on Save only, which is the one property that sets it apart from
        ' Close. Unlike every other control here, Save is given no Name.
        MainSaveButton = New Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Close gets no security group, so only Save is tied to the permission group.
        MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Asset Add"


        ' Serial number is the only input with IsRequired set, and the asterisk in its label
        ' caption matches that. Both text boxes cap input at 25 characters.
        AssetSerialNoTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "AssetSerialNoTextBox",
            .IsRequired = True,
            .MaxLength = 25,
            .Height = 23
        }
        AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        ' Each input gets both a security group and the Editable design permission type.
        AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        AssetSerialNoTextBox_Label = New Labels.Label With {
            .Caption = "Serial No: *"
        }
        ' Labels get the security group but no design permission type.
        AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Optional field: same 25-character limit as the serial number, but IsRequired is not set.
        ClientPalletRefTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "ClientPalletRefTextBox",
            .MaxLength = 25,
            .Height = 23
        }
        ClientPalletRefTextBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        ClientPalletRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ClientPalletRefTextBox_Label = New Labels.Label With {
            .Caption = "Client Pallet Ref:"
        }
        ClientPalletRefTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Combo boxes are created with only a name and height; no items or data source are set
        ' here. Each Name matches its property name.
        OriginalAssetTypeIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "OriginalAssetTypeIDComboBox",
            .Height = 23
        }
        OriginalAssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        OriginalAssetTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        OriginalAssetTypeIDComboBox_Label = New Labels.Label With {
            .Caption = "Asset Type:"
        }
        OriginalAssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Same setup as the asset type combo: name, height 23, group and Editable.
        OriginalManufactureYearComboBox = New ComboBoxes.ComboBox() With {
            .Name = "OriginalManufactureYearComboBox",
            .Height = 23
        }
        OriginalManufactureYearComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        OriginalManufactureYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        OriginalManufactureYearComboBox_Label = New Labels.Label With {
            .Caption = "Year of Manufacture:"
        }
        OriginalManufactureYearComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Same setup as the other combo boxes.
        SuggestedOwnerClientIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "SuggestedOwnerClientIDComboBox",
            .Height = 23
        }
        SuggestedOwnerClientIDComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        SuggestedOwnerClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        SuggestedOwnerClientIDComboBox_Label = New Labels.Label With {
            .Caption = "Suggested Owner:"
        }
        SuggestedOwnerClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Same setup as the other combo boxes.
        OriginalAssetModelIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "OriginalAssetModelIDComboBox",
            .Height = 23
        }
        OriginalAssetModelIDComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        OriginalAssetModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        OriginalAssetModelIDComboBox_Label = New Labels.Label With {
            .Caption = "Model:"
        }
        OriginalAssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Same setup as the other combo boxes.
        OriginalManufacturerIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "OriginalManufacturerIDComboBox",
            .Height = 23
        }
        OriginalManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        OriginalManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        OriginalManufacturerIDComboBox_Label = New Labels.Label With {
            .Caption = "Manufacturer:"
        }
        OriginalManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

        ' Last of the six combo boxes, set up the same way as the rest.
        OriginalServiceContractIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "OriginalServiceContractIDComboBox",
            .Height = 23
        }
        OriginalServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Consignment Asset Add"
        OriginalServiceContractIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        OriginalServiceContractIDComboBox_Label = New Labels.Label With {
            .Caption = "Service Contract:"
        }
        OriginalServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Asset Add"

    End Sub

    Public Property HeaderPanelTitleLabel As Labels.Label
    Public Property HeaderPanelSubTitleLabel As Labels.Label
    ''' <summary>
    ''' Not created in the constructor, so it stays Nothing unless assigned from outside.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label
    ''' <summary>
    ''' Starts at 4047 on every new instance, while the other nullable keys start as Nothing.
    ''' </summary>
    Public Property AppScreenID As Nullable(Of Integer) = 4047
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    ''' <summary>
    ''' These record keys and the repatriation flag are Nothing until assigned; nothing in this
    ''' class sets them.
    ''' </summary>
    Public Property AssetID As Nullable(Of Integer)
    Public Property SalesOrderID As Nullable(Of Integer)
    Public Property SalesOrderLineID As Nullable(Of Integer)
    Public Property IsRepatriation As Nullable(Of Boolean)

    ''' <summary>
    ''' Each label property is paired with the input it captions, and both are created together in
    ''' the constructor.
    ''' </summary>
    Public Property AssetSerialNoTextBox_Label As Labels.Label
    Public Property AssetSerialNoTextBox As TextBoxes.NonMaskedTextBox
    Public Property ClientPalletRefTextBox_Label As Labels.Label
    Public Property ClientPalletRefTextBox As TextBoxes.NonMaskedTextBox
    Public Property OriginalAssetTypeIDComboBox_Label As Labels.Label
    Public Property OriginalAssetTypeIDComboBox As ComboBoxes.ComboBox
    Public Property OriginalManufactureYearComboBox_Label As Labels.Label
    Public Property OriginalManufactureYearComboBox As ComboBoxes.ComboBox
    Public Property SuggestedOwnerClientIDComboBox_Label As Labels.Label
    Public Property SuggestedOwnerClientIDComboBox As ComboBoxes.ComboBox
    Public Property OriginalAssetModelIDComboBox_Label As Labels.Label
    Public Property OriginalAssetModelIDComboBox As ComboBoxes.ComboBox
    Public Property OriginalManufacturerIDComboBox_Label As Labels.Label
    Public Property OriginalManufacturerIDComboBox As ComboBoxes.ComboBox
    Public Property OriginalServiceContractIDComboBox_Label As Labels.Label
    Public Property OriginalServiceContractIDComboBox As ComboBoxes.ComboBox
End Class
End Namespace
