' Builds the editor screen's controls and the context values that go with them, for one service
' item failure category record. The class implements IFields and exposes everything as settable
' properties: header labels, Save, Close and Delete buttons, nullable record and context IDs, and
' a label/input pair for each editable field. The constructor creates every control except the
' user-info header label, setting captions, heights and names. It puts the buttons, except Close,
' and all field controls in the "Service Contracts" security group. The configuration it receives
' is kept in a read-only field.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace ServiceItemFailureCategory.Editor
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Set once from the constructor argument and never reassigned, because the field is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Starts at a fixed value on each new instance but remains a public, nullable property, so a
    ''' caller can replace or clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4359
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    
    ''' <summary>
    ''' These context values are Integer?, Boolean? or String, so "not set" (Nothing) differs from a
    ''' real 0 or False. All start as Nothing, and the constructor never assigns them.
    ''' </summary>
    Public Property ServiceItemFailureCategoryID As Integer? = Nothing
    Public Property ServiceItemID As Integer? = Nothing
    Public Property ServiceContractID As Integer? = Nothing
    Public Property ServiceItemFullName As String = Nothing
    Public Property ServiceItemTypeID As Integer? = Nothing
    Public Property HasProcessedAssetServiceItem As Boolean? = Nothing

    ''' <summary>
    ''' Each field is a pair: the input control and its caption label. Both halves get the same
    ''' security group, but only the input gets a DesignPermissionType.
    ''' </summary>
    Public Property FailureTypeIDComboBox_Label As Label
    Public Property FailureTypeIDComboBox As ComboBox
    Public Property IsActiveCheckBox_Label As Label
    Public Property IsActiveCheckBox As CheckBox
    Public Property IsRepairableCheckBox_Label As Label
    Public Property IsRepairableCheckBox As CheckBox
    Public Property IsWarrantyCheckBox_Label As Label
    Public Property IsWarrantyCheckBox As CheckBox
    Public Property WarrantyYearTextBox_Label As Label
    Public Property WarrantyYearTextBox As MaskedNumericTextBox(Of Integer)
    Public Property IsPhotoReqOnNonRepairableFailureCheckBox_Label As Label
    Public Property IsPhotoReqOnNonRepairableFailureCheckBox As CheckBox
    Public Property FailureCategoryIDComboBox_Label As Label
    Public Property FailureCategoryIDComboBox As ComboBox
    Public Property IsInvoiceAsMajorRepairCheckBox_Label As Label
    Public Property IsInvoiceAsMajorRepairCheckBox As CheckBox
    Public Property IsInvoiceAsPaintRepairBossCheckBox_Label As Label
    Public Property IsInvoiceAsPaintRepairBossCheckBox As CheckBox
    Public Property IsInvoiceAsPaintRepairCannisterCheckBox_Label As Label
    Public Property IsInvoiceAsPaintRepairCannisterCheckBox As CheckBox

    ''' <summary>
    ''' Builds the controls in the same order as the properties are declared.
    ''' HeaderPanelUserInfoLabel is not created here, so it is still Nothing after construction.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title uses a 14-point white font and a fixed caption. The subtitle uses 12-point
        ' yellow text and has no caption set here.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Service Step Failure Category"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

        ' Close is the only button given a Name. It has no IsDataAction flag and no security
        ' group, unlike Save and Delete.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and Delete are both marked as data actions and placed in the same security group as
        ' the fields they act on. Neither is given a Name.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"
        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Service Contracts"

        ' The two combo boxes are the only inputs with IsRequired = True, and their label captions
        ' end in "*" to match. All other inputs are optional.
        FailureTypeIDComboBox = New ComboBox With {.Name = "FailureTypeIDComboBox", .IsRequired = True, .Height = 23}
        FailureTypeIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ' Most inputs, from this one through FailureCategoryIDComboBox, get PermissionType.HIDDEN
        ' as their design permission. The three invoice check boxes further down get WRITE
        ' instead.
        FailureTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        FailureTypeIDComboBox_Label = New Label With {.Caption = "Failure Type: *"}
        FailureTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        IsRepairableCheckBox = New CheckBox With {.Name = "IsRepairableCheckBox", .Height = 23}
        IsRepairableCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsRepairableCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        IsRepairableCheckBox_Label = New Label With {.Caption = "Repairable Failure?:"}
        IsRepairableCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        IsWarrantyCheckBox = New CheckBox With {.Name = "IsWarrantyCheckBox", .Height = 23}
        IsWarrantyCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsWarrantyCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        IsWarrantyCheckBox_Label = New Label With {.Caption = "Warranty Failure?:"}
        IsWarrantyCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ' The range 0 to 2,000,000,000 fits inside Integer, whose maximum is 2,147,483,647, so the
        ' generic Of Integer value cannot overflow at the maximum. MaxLength 9 together with the
        ' "d0" format (plain digits, no separators) caps typed input at 999,999,999. For example,
        ' "123456789" is accepted at 9 characters, while a tenth digit cannot be entered. In
        ' practice, MaxLength is therefore reached before MaxValue.
        WarrantyYearTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "WarrantyYearTextBox", .MinValue = 0D, .MaxValue = New Decimal(2000000000L), .MaxLength = 9, .FormatString = "d0", .Height = 23}
        WarrantyYearTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
        WarrantyYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        WarrantyYearTextBox_Label = New Label With {.Caption = "Warranty Years:"}
        WarrantyYearTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        IsPhotoReqOnNonRepairableFailureCheckBox = New CheckBox With {.Name = "IsPhotoReqOnNonRepairableFailureCheckBox", .Height = 23}
        IsPhotoReqOnNonRepairableFailureCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsPhotoReqOnNonRepairableFailureCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        IsPhotoReqOnNonRepairableFailureCheckBox_Label = New Label With {.Caption = "Photo Req On Failure?:"}
        IsPhotoReqOnNonRepairableFailureCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ' This is the second required field. It follows the same HIDDEN pattern as the failure
        ' type combo.
        FailureCategoryIDComboBox = New ComboBox With {.Name = "FailureCategoryIDComboBox", .IsRequired = True, .Height = 23}
        FailureCategoryIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
        FailureCategoryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
        FailureCategoryIDComboBox_Label = New Label With {.Caption = "Failure Category: *"}
        FailureCategoryIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ' This check box and the two after it are the only inputs created with
        ' PermissionType.WRITE. Changing that value here affects all three invoice options only if
        ' each line is edited.
        IsInvoiceAsMajorRepairCheckBox = New CheckBox With {.Name = "IsInvoiceAsMajorRepairCheckBox", .Height = 23}
        IsInvoiceAsMajorRepairCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsInvoiceAsMajorRepairCheckBox.ControlPermissions.DesignPermissionType = PermissionType.WRITE
        IsInvoiceAsMajorRepairCheckBox_Label = New Label With {.Caption = "Invoice As Major Repair?:"}
        IsInvoiceAsMajorRepairCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        IsInvoiceAsPaintRepairBossCheckBox = New CheckBox With {.Name = "IsInvoiceAsPaintRepairBossCheckBox", .Height = 23}
        IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.DesignPermissionType = PermissionType.WRITE
        IsInvoiceAsPaintRepairBossCheckBox_Label = New Label With {.Caption = "Invoice As Paint Repair (Boss)?:"}
        IsInvoiceAsPaintRepairBossCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        ' This is the last control built. Every field label, from FailureTypeIDComboBox_Label
        ' through this one, carries the "Service Contracts" security group.
        IsInvoiceAsPaintRepairCannisterCheckBox = New CheckBox With {.Name = "IsInvoiceAsPaintRepairCannisterCheckBox", .Height = 23}
        IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
        IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.WRITE
        IsInvoiceAsPaintRepairCannisterCheckBox_Label = New Label With {.Caption = "Invoice As Paint Repair (Cannister)?:"}
        IsInvoiceAsPaintRepairCannisterCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

    End Sub
End Class
End Namespace
