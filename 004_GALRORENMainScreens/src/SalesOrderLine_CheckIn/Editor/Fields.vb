' Declares the controls and state values for an asset check-in editor and applies control-level
' permissions to them. Property initializers build each label, text box, combo box, check box and
' button with its caption, name, height, length limit and required flag. The constructor body then
' assigns a security group to most controls and their labels, and a design permission type of View
' or Edit to the data-entry controls. The remaining nullable IDs, flags and strings hold editor
' state. Code outside this class reads and writes all of them through IFields, and no member does
' more than store its value.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_CheckIn.Editor
    ''' <summary>
    ''' All members are public read-write auto-properties. Code outside the class can swap a control
    ''' for a new instance, and the swapped-in control will not carry the permissions set in the
    ''' constructor, because those went to the initializer-built objects.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration handed in at construction. ReadOnly lets it be assigned only here, so the
        ''' reference is fixed for the lifetime of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' In VB, auto-property initializers run before the statements in the constructor body, so
        ''' every control referenced below already exists. If a control's creation moved into this
        ''' body below its permission lines, those lines would throw NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The Save, photo and stock-cage buttons get a security group but no
            ' DesignPermissionType, so the library default applies to them. The Close button is
            ' given no group at all.
            MainSaveButton.ControlPermissions.SecurityGroup = "Check In"
            Main_AddPhotoButton.ControlPermissions.SecurityGroup = "Check In"
            Main_ClearPhotoButton.ControlPermissions.SecurityGroup = "Check In"
            Main_ViewPhotoButton.ControlPermissions.SecurityGroup = "Check In"
            Main_AddStockCageButton.ControlPermissions.SecurityGroup = "Check In"

            ' The match-type box has no companion label property, so only the box itself is
            ' grouped. It is View-only, like the other fields that show a looked-up name.
            AssetMatchTypeNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            AssetMatchTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View

            AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Check In"
            AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' Labels only ever receive a security group, never a design permission type. Each
            ' label uses the same group as the control it captions.
            AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            AssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            AssetTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            BadgeClientIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            BadgeClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            BadgeClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            CleanAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The duplicate text box and its label use a separate group. Their access can
            ' therefore be granted or withheld independently of the main "Check In" group.
            DuplicateTextTextBox.ControlPermissions.SecurityGroup = "Check In Duplicate Text"
            DuplicateTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            DuplicateTextTextBox_Label.ControlPermissions.SecurityGroup = "Check In Duplicate Text"

            LabelClientIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            LabelClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LabelClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ManufacturerSerialNoTextBox.ControlPermissions.SecurityGroup = "Check In"
            ManufacturerSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufacturerSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ManufactureYearComboBox.ControlPermissions.SecurityGroup = "Check In"
            ManufactureYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufactureYearComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ModuleSerialNoTextBox.ControlPermissions.SecurityGroup = "Check In"
            ModuleSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ModuleSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            NoOfCapsTextBox.ControlPermissions.SecurityGroup = "Check In"
            NoOfCapsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            NoOfCapsTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            RepairAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The return reason is shown as a View-only name, while its ID is held separately in
            ' ReturnReasonID.
            ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ReverseRepairYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            ReverseRepairYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ReverseRepairYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            SIMIMEINoTextBox.ControlPermissions.SecurityGroup = "Check In"
            SIMIMEINoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            SIMIMEINoTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            SIMRecoveredYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            SIMRecoveredYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            SIMRecoveredYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            StockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            StockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            StockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            StockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            StockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            StockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The photo check box is View-only. Its label stays in the ordinary "Check In" group.
            HasCheckInPhotoCheckBox.ControlPermissions.SecurityGroup = "Check In"
            HasCheckInPhotoCheckBox.ControlPermissions.DesignPermissionType = PermissionType.View
            HasCheckInPhotoCheckBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The duplicate check box shares the duplicate-text group and, having no label
            ' property, is the only member of its pair.
            IsDuplicateCheckInCheckBox.ControlPermissions.SecurityGroup = "Check In Duplicate Text"
            IsDuplicateCheckInCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            LayerCountTextBox.ControlPermissions.SecurityGroup = "Check In"
            LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The suggested parent location is set to Edit, unlike the suggested stock cage name
            ' below, which is View. Each pair can be changed on its own.
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            SuggestedStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            SuggestedStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            SuggestedStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Check In"
            AssetModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The owner and service contract names are View-only. The matching IDs are stored in
            ' separate nullable properties further down.
            CompositeOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            CompositeOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            CompositeOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ServiceContractFullNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ServiceContractFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            ServiceContractFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"
        End Sub

#Region "Header Controls"

        ''' <summary>
        ''' The title uses a size-14 font from StyleHelper, white text and a fixed caption.
        ''' </summary>
        Public Property HeaderPanelTitleLabel() As Label = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Asset Check In"
        }

        ''' <summary>
        ''' The subtitle has a font and colour but no caption, so its text is blank until another
        ''' part of the program sets it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel() As Label = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        ''' <summary>
        ''' This label has no initializer, so it is Nothing until assigned, and callers must assign
        ''' it before use.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel() As Label

        ''' <summary>
        ''' This nullable screen identifier is preset to a fixed number. Being Integer?, it can also
        ''' be cleared to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4077


#End Region
#Region "Form Buttons"

        ''' <summary>
        ''' The Close button sets Name explicitly and leaves IsDataAction at the library default.
        ''' Both form buttons are 29 high with DefaultTabStop False, while in-form buttons are 23
        ''' high.
        ''' </summary>
        Public Property MainCancelButton() As Button = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ''' <summary>
        ''' Save is the only button created with IsDataAction True. The photo and stock-cage buttons
        ''' set it False explicitly.
        ''' </summary>
        Public Property MainSaveButton() As Button = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ''' <summary>
        ''' The photo and stock-cage buttons carry fixed Name values ("AddPhoto", "ClearPhoto",
        ''' "ViewPhoto", "AddStockCage") alongside their captions.
        ''' </summary>
        Public Property Main_AddPhotoButton() As Button = New Button With {.Caption = "Take &Photo", .Name = "AddPhoto", .Height = 23, .IsDataAction = False}

        Public Property Main_ClearPhotoButton() As Button = New Button With {.Caption = "C&lear", .Name = "ClearPhoto", .Height = 23, .IsDataAction = False}

        Public Property Main_ViewPhotoButton() As Button = New Button With {.Caption = "&View", .Name = "ViewPhoto", .Height = 23, .IsDataAction = False}

        Public Property Main_AddStockCageButton() As Button = New Button With {.Caption = "Cre&ate New Stock Cage", .Name = "AddStockCage", .Height = 23, .IsDataAction = False}

#End Region

#Region "Section Head: Client Details"

#End Region

#Region "Section Head: Asset Details"

        ''' <summary>
        ''' The match type is shown as text, while its ID and traffic-light ID live in plain
        ''' nullable properties that nothing here ties to the box.
        ''' </summary>
        Public Property AssetMatchTypeNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "AssetMatchTypeNameTextBox", .Height = 23}
        Public Property AssetMatchTypeID As Integer?
        Public Property AssetMatchTypeTrafficLightID As Integer?

        Public Property AssetID As Integer?

        ''' <summary>
        ''' Serial number and asset type are the only inputs created with IsRequired True. Their
        ''' label captions end in an asterisk to match. The serial number is limited to 25
        ''' characters.
        ''' </summary>
        Public Property AssetSerialNoTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "AssetSerialNoTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
        Public Property AssetSerialNoTextBox_Label() As Label = New Label With {.Caption = "Serial No: *"}

        Public Property AssetTypeIDComboBox() As ComboBox = New ComboBox With {.Name = "AssetTypeIDComboBox", .IsRequired = True, .Height = 23}
        Public Property AssetTypeIDComboBox_Label() As Label = New Label With {.Caption = "Asset Type: *"}
        Public Property AssetTypeID As Integer?

        Public Property BadgeClientIDComboBox() As ComboBox = New ComboBox With {.Name = "BadgeClientIDComboBox", .Height = 23}
        Public Property BadgeClientIDComboBox_Label() As Label = New Label With {.Caption = "Badge:"}
        ''' <summary>
        ''' The Is...Req flags are Boolean?, so each has three states. Nothing is distinct from
        ''' False, and in VB a comparison such as flag = True yields Nothing rather than False when
        ''' the flag is unset. These flags sit apart from the controls' design-time IsRequired,
        ''' which is False for combo boxes like this one.
        ''' </summary>
        Public Property IsBadgeClientReq As Boolean?

        Public Property CleanAtCheckInYNAnswerIDComboBox() As ComboBox = New ComboBox With {.Name = "CleanAtCheckInYNAnswerIDComboBox", .Height = 23}
        Public Property CleanAtCheckInYNAnswerIDComboBox_Label() As Label = New Label With {.Caption = "Cleaned?:"}
        Public Property IsAutoDestructionApprovedOnCheckIn As Boolean?
        Public Property IsCleanAtCheckInReq As Boolean?

        ''' <summary>
        ''' The duplicate text shares the serial number's 25-character limit.
        ''' </summary>
        Public Property DuplicateTextTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "DuplicateTextTextBox", .MaxLength = 25, .Height = 23}
        Public Property DuplicateTextTextBox_Label() As Label = New Label With {.Caption = "Duplicate Asset?:"}

        Public Property IsDuplicateCheckInCheckBox() As CheckBox = New CheckBox With {.Name = "IsDuplicateCheckInCheckBox", .Height = 23}

        Public Property LabelClientIDComboBox() As ComboBox = New ComboBox With {.Name = "LabelClientIDComboBox", .Height = 23}
        Public Property LabelClientIDComboBox_Label() As Label = New Label With {.Caption = "Label:"}
        Public Property IsLabelClientReq As Boolean?

        Public Property ManufacturerIDComboBox() As ComboBox = New ComboBox With {.Name = "ManufacturerIDComboBox", .Height = 23}
        Public Property ManufacturerIDComboBox_Label() As Label = New Label With {.Caption = "Manufacturer:"}
        Public Property IsManufacturerReq As Boolean?

        ''' <summary>
        ''' The manufacturer serial allows 50 characters, double the asset serial limit.
        ''' </summary>
        Public Property ManufacturerSerialNoTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ManufacturerSerialNoTextBox", .MaxLength = 50, .Height = 23}
        Public Property ManufacturerSerialNoTextBox_Label() As Label = New Label With {.Caption = "Manufacturer Serial / GUID:"}
        Public Property IsManufacturerSerialNoReq As Boolean?

        Public Property ManufactureYearComboBox() As ComboBox = New ComboBox With {.Name = "ManufactureYearComboBox", .Height = 23}
        Public Property ManufactureYearComboBox_Label() As Label = New Label With {.Caption = "Year of Manufacture:"}
        Public Property IsManufactureYearReq As Boolean?

        Public Property ModelGroupNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ModelGroupNameTextBox", .Height = 23}
        Public Property ModelGroupNameTextBox_Label() As Label = New Label With {.Caption = "Model Group:"}
        Public Property IsAssetModelReq As Boolean?

        ''' <summary>
        ''' The module serial is the shortest free-text input, at 20 characters.
        ''' </summary>
        Public Property ModuleSerialNoTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ModuleSerialNoTextBox", .MaxLength = 20, .Height = 23}
        Public Property ModuleSerialNoTextBox_Label() As Label = New Label With {.Caption = "Module Serial No:"}
        Public Property IsModuleSerialNoReq As Boolean?

        ''' <summary>
        ''' The caps count is limited to 9 characters and the range 0 to 2,000,000,000. With
        ''' MaxLength 9 the largest typeable value is 999,999,999, below MaxValue, which itself is
        ''' under Int32's 2,147,483,647. The "d0" format shows 1234 with no group separators.
        ''' </summary>
        Public Property NoOfCapsTextBox() As MaskedNumericTextBox(Of Integer) = New MaskedNumericTextBox(Of Integer) With {.Name = "NoOfCapsTextBox", .MaxLength = 9, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000, .Height = 23}
        Public Property NoOfCapsTextBox_Label() As Label = New Label With {.Caption = "No of Caps Replaced:"}

        Public Property RepairAtCheckInYNAnswerIDComboBox() As ComboBox = New ComboBox With {.Name = "RepairAtCheckInYNAnswerIDComboBox", .Height = 23}
        Public Property RepairAtCheckInYNAnswerIDComboBox_Label() As Label = New Label With {.Caption = "Non-Separation Repair?:"}
        Public Property IsRepairAtCheckInReq As Boolean?

        Public Property ReturnReasonNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ReturnReasonNameTextBox", .Height = 23}
        Public Property ReturnReasonNameTextBox_Label() As Label = New Label With {.Caption = "Return Reason:"}
        Public Property ReturnReasonID As Integer?

        ''' <summary>
        ''' The reverse-repair answer and ReverseRepairParentAssetInstanceID are separate members.
        ''' Choosing an answer does not set the ID here.
        ''' </summary>
        Public Property ReverseRepairYNAnswerIDComboBox() As ComboBox = New ComboBox With {.Name = "ReverseRepairYNAnswerIDComboBox", .Height = 23}
        Public Property ReverseRepairYNAnswerIDComboBox_Label() As Label = New Label With {.Caption = "Reverse Repair?:"}
        Public Property ReverseRepairParentAssetInstanceID As Integer?

        Public Property SIMIMEINoTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "SIMIMEINoTextBox", .MaxLength = 25, .Height = 23}
        Public Property SIMIMEINoTextBox_Label() As Label = New Label With {.Caption = "SIM IMEI No:"}

        Public Property SIMRecoveredYNAnswerIDComboBox() As ComboBox = New ComboBox With {.Name = "SIMRecoveredYNAnswerIDComboBox", .Height = 23}
        Public Property SIMRecoveredYNAnswerIDComboBox_Label() As Label = New Label With {.Caption = "SIM Recovered?:"}
        Public Property IsSIMRecoveryAtDestruction As Boolean?

        ''' <summary>
        ''' Both stock-location names allow 75 characters. The SalesOrderMode_ flags beside them are
        ''' plain nullable values with no link to any control.
        ''' </summary>
        Public Property StockCageStockLocationNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "StockCageStockLocationNameTextBox", .MaxLength = 75, .Height = 23}
        Public Property StockCageStockLocationNameTextBox_Label() As Label = New Label With {.Caption = "Stock Cage Ref:"}
        Public Property SalesOrderMode_IsDisposalCheckInAndDestroy As Boolean?
        Public Property SalesOrderMode_IsGasRegulatorCheckIn As Boolean?
        Public Property StockCageStockLocationName_IsInternal As Boolean?

        Public Property StockLayerStockLocationNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "StockLayerStockLocationNameTextBox", .MaxLength = 75, .Height = 23}
        Public Property StockLayerStockLocationNameTextBox_Label() As Label = New Label With {.Caption = "Layer:"}

        Public Property IsTriageRefurbishment As Boolean?

#End Region

#Region "Section Head: SalesOrderHead Details"
        ''' <summary>
        ''' This region holds only state values and the photo, layer and suggestion controls.
        ''' DeliveryPalletStockLocationID has no control of its own.
        ''' </summary>
        Public Property DeliveryPalletStockLocationID As Integer?
        Public Property IsNoOfCapsReq As Boolean?

        ''' <summary>
        ''' The photo check box is paired with two separate flags, IsCheckInPhotoReq and
        ''' SalesOrderMode_IsNotCheckInPhotoReq. Both are set independently, and nothing here
        ''' reconciles them.
        ''' </summary>
        Public Property HasCheckInPhotoCheckBox() As CheckBox = New CheckBox With {.Name = "HasCheckInPhotoCheckBox", .Height = 23}
        Public Property HasCheckInPhotoCheckBox_Label() As Label = New Label With {.Caption = "Check In Photo:"}
        Public Property IsCheckInPhotoReq As Boolean?
        Public Property SalesOrderMode_IsNotCheckInPhotoReq As Boolean?

        ''' <summary>
        ''' Layer count differs from caps count only in its "n0" format. A value of 1234 shows as
        ''' 1,234, with the culture's group separator.
        ''' </summary>
        Public Property LayerCountTextBox() As MaskedNumericTextBox(Of Integer) = New MaskedNumericTextBox(Of Integer) With {.Name = "LayerCountTextBox", .MaxLength = 9, .FormatString = "n0", .MinValue = 0, .MaxValue = 2000000000, .Height = 23}
        Public Property LayerCountTextBox_Label() As Label = New Label With {.Caption = "No of Layers:"}

        Public Property SuggestedParentStockLocationFullNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "SuggestedParentStockLocationFullNameTextBox", .Height = 23}
        Public Property SuggestedParentStockLocationFullNameTextBox_Label() As Label = New Label With {.Caption = "Stock Location/Handling Unit:"}

        ''' <summary>
        ''' Neither suggested-location box sets MaxLength, so the control's default limit applies.
        ''' </summary>
        Public Property SuggestedStockLocationNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "SuggestedStockLocationNameTextBox", .Height = 23}
        Public Property SuggestedStockLocationNameTextBox_Label() As Label = New Label With {.Caption = "Suggested Stock Cage Ref:"}
#End Region

#Region "Section Head: SalesOrder Details"

#End Region

#Region "Section Head: SalesOrderLine Details"

        ''' <summary>
        ''' The model combo box has no required flag here. Requiredness is held in IsAssetModelReq,
        ''' declared with the model group.
        ''' </summary>
        Public Property AssetModelIDComboBox() As ComboBox = New ComboBox With {.Name = "AssetModelIDComboBox", .Height = 23}
        Public Property AssetModelIDComboBox_Label() As Label = New Label With {.Caption = "Model:"}
        ''' <summary>
        ''' CompositeOwnerClientID and SuggestedOwnerClientID are independent properties. Setting
        ''' one leaves the other unchanged.
        ''' </summary>
        Public Property CompositeOwnerClientID As Integer?
        Public Property CompositeOwnerClientNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "CompositeOwnerClientNameTextBox", .Height = 23}
        Public Property CompositeOwnerClientNameTextBox_Label() As Label = New Label With {.Caption = "Owner (or Suggested):"}
        Public Property SalesOrderLineID As Integer?
        Public Property ServiceContractFullNameTextBox() As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ServiceContractFullNameTextBox", .Height = 23}
        Public Property ServiceContractFullNameTextBox_Label() As Label = New Label With {.Caption = "Service Contract:"}
        Public Property ServiceContractID As Integer?
        Public Property SuggestedOwnerClientID As Integer?
        ''' <summary>
        ''' This is a nullable flag, not a combo box, so it has no control or permission entry.
        ''' </summary>
        Public Property WorkReqAtCheckInYNAnswerID_IsYes As Boolean?

#End Region

#Region "Header: Workflow Events"

        ''' <summary>
        ''' This region holds only values, no controls. Several near-duplicates, such as
        ''' SalesOrderID and CompositeSalesOrderID, ConsignmentClientID and
        ''' CompositeConsignmentClientID, and DeliveryPalletLocationID and
        ''' DeliveryPalletStockLocationID, are separate auto-properties with no shared backing
        ''' field, so each must be set on its own.
        ''' </summary>
        Public Property CompositeConsignmentClientID() As Integer?
        Public Property CompositeSalesOrderID() As Integer?
        Public Property FileRefID() As Integer?
        Public Property IsCloseOnSave() As Boolean?
        Public Property IsFromWorkReq() As Boolean?
        Public Property IsServiceContractLookupComplete() As Boolean?
        Public Property IsSIMRecoveredReq() As Boolean?
        Public Property IsStockCageAndLayerReq() As Boolean?
        Public Property SalesOrderMode_IsTriageCheckInAndProcess As Boolean?
        Public Property SuggestedStockCageStockLocationID As Integer?
        ''' <summary>
        ''' String properties start as Nothing, not an empty string, until assigned.
        ''' </summary>
        Public Property ConsignmentClientName() As String
        Public Property DeliveryPalletLocationID() As Integer?
        Public Property DeliveryPalletStockLocationName() As String
        Public Property IsGasRegulator() As Boolean?
        Public Property IsRepatriation() As Boolean?
        Public Property IsReverseRepair() As Boolean?
        Public Property SalesOrderID() As Integer?
        ''' <summary>
        ''' Like every nullable here, this property starts as Nothing until something outside this
        ''' class assigns it.
        ''' </summary>
        Public Property ConsignmentClientID() As Integer?

#End Region

    End Class
End Namespace
