' Builds every control of an asset details screen: header labels, five tabs, action buttons,
' filter combos, field boxes with their labels, and four grids with their columns and "View
' Related >>" dropdown menus. The constructor only creates and configures objects; it binds no
' data and wires no events. Each control is given a security group string and, for fields and
' filters, a design permission type, so all permission declarations for the screen live in this
' one place. Grid columns are stored in Shared fields of nested column holder types, and each Grid
' is then built from that holder's Type. The TabStrip is assembled last and handed the stored
' configuration for its key handling.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common.DAL.Silos

Namespace Asset.Details

    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Builds all controls in one pass, and two orderings inside it matter. First, _cfg is
        ''' assigned at the top and read again by the last statement. Second, every column of a grid
        ''' is assigned before anything that takes it as an argument is constructed, including the
        ''' Boolean flag columns that dropdown items and delete buttons receive. VB reads a Shared
        ''' field's current value at the call, so moving a flag column below its consumer would pass
        ''' Nothing. The same applies to the Grid constructors, which come after all of their
        ''' columns.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Stored in a field because the final call, Tabs.UseCustomKeyHandlers(_cfg), reads it
            ' again. Any code that moves that call must still keep it after this assignment, or
            ' the tab strip receives Nothing.
            _cfg = configuration

            ' The title is a literal caption, so every instance shows the same heading in white at
            ' 14 points. Only the size argument differs between the three header labels; both
            ' Boolean flags passed to StyleHelper.GetFont are False for all three.
            HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Asset Details"}
            ' Only the font and yellow colour are set, with no caption, so this label stays blank
            ' until some other code assigns it text.
            HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}
            ' The caption is built once by concatenating the current user's display name, a dash
            ' separator and the role, so it does not follow later changes to the current user.
            ' VB's & operator turns a Nothing operand into an empty piece rather than raising an
            ' error. AutoSize is off and the alignment is TopRight, so the text is aligned inside
            ' whatever bounds the layout gives the label, and the label does not resize to fit it.
            HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

            ' -------------------------------------------------------------
            ' TABS
            ' -------------------------------------------------------------
            MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}
            ' MainTab, MainSaveButton and most field controls on this screen all use the "Assets"
            ' group. The group names are plain literals repeated throughout this constructor with
            ' no shared constant, so renaming a group means changing every matching string.
            MainTab.ControlPermissions.SecurityGroup = "Assets"
            ' This button and AssetStorageCancelButton share the Name "CancelButton", while
            ' neither save button is given a Name. DefaultTabStop is False on all four buttons,
            ' and both save buttons are marked IsDataAction.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Only the save button of this pair receives a security group; the cancel button has
            ' none set.
            MainSaveButton.ControlPermissions.SecurityGroup = "Assets"

            ' The tab Names "SalesOrderLine_ByAssetID", "SalesOrderLine_AuditTrail", "Movement"
            ' and "AssetStorage" match the grid names below once the "Grid" suffix is removed.
            ' Keep that naming if you add a tab with its own grid.
            SalesOrderLine_ByAssetIDTab = New Tab() With {.Name = "SalesOrderLine_ByAssetID", .Caption = "Consignment Orders"}
            SalesOrderLine_ByAssetIDTab.ControlPermissions.SecurityGroup = "Assets"

            ' The audit trail tab is in "Assets", like the consignment orders and movement tabs.
            ' The storage tab is the only tab placed in a different group.
            SalesOrderLine_AuditTrailTab = New Tab() With {.Name = "SalesOrderLine_AuditTrail", .Caption = "Audit Trail"}
            SalesOrderLine_AuditTrailTab.ControlPermissions.SecurityGroup = "Assets"

            ' The movement tab has no buttons of its own in this constructor; it holds only a
            ' filter combo, its label and MovementGrid.
            MovementTab = New Tab() With {.Name = "Movement", .Caption = "Asset Movements"}
            MovementTab.ControlPermissions.SecurityGroup = "Assets"

            ' The storage tab and its save button use "Asset Storage" rather than "Assets", so
            ' permission for storage is declared separately from the rest of the screen.
            AssetStorageTab = New Tab() With {.Name = "AssetStorage", .Caption = "Asset Storage"}
            AssetStorageTab.ControlPermissions.SecurityGroup = "Asset Storage"
            ' The storage tab has its own cancel and save pair, separate from the Main tab's pair.
            ' It uses the same height of 29, the same DefaultTabStop setting and the same
            ' IsDataAction flag on the save button.
            AssetStorageCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            AssetStorageSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' The save button's group matches its tab's group. This is the same pairing used by
            ' MainTab and MainSaveButton.
            AssetStorageSaveButton.ControlPermissions.SecurityGroup = "Asset Storage"

            ' -------------------------------------------------------------
            ' BUTTONS
            ' -------------------------------------------------------------

            EditSalesOrderLine_StockLayerStockLocationIDButton = New Button() With {.Caption = "Move to Stoc&k Cage >>", .Name = "EditSalesOrderLine_StockLayerStockLocationID", .Height = 29, .IsDataAction = False}
            ' Each action button declares its own group, and most of them differ from "Assets".
            ' Tab permission and each action's permission are therefore set independently. This
            ' one stays in "Assets" and, like the asset type button, is IsDataAction False. Its
            ' Name, "EditSalesOrderLine_StockLayerStockLocationID", follows the same stock-layer
            ' naming as StockLayerStockLocationFullNameTextBox.
            EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.SecurityGroup = "Assets"

            ' The two undo buttons use separate groups: "Destruction Approval" here and
            ' "Destruction" for Undo Destroy. Each reversal is therefore permissioned on its own,
            ' even though both are IsDataAction buttons.
            UndoApproveDestructionButton = New Button() With {.Caption = "Un&do Destruction Approval", .Name = "UndoApproveDestruction", .Height = 29, .IsDataAction = True}
            ' Any ampersand in a button caption sits before a letter. Across this block and the
            ' tab buttons those letters are c, s, k, d, y, l, p and a, and no letter is repeated
            ' except where the buttons sit on different tabs.
            UndoApproveDestructionButton.ControlPermissions.SecurityGroup = "Destruction Approval"

            ' Undo Destroy uses the letter after its ampersand, y, which keeps it distinct from
            ' Un&do's d on the same screen.
            UndoDestroyButton = New Button() With {.Caption = "Undo Destro&y", .Name = "UndoDestroy", .Height = 29, .IsDataAction = True}
            UndoDestroyButton.ControlPermissions.SecurityGroup = "Destruction"

            ' This button pairs by name with AssetSerialNoTextBox. That box is declared ReadOnly
            ' at design level while also being IsRequired. The button has its own dedicated group,
            ' "Asset Serial Number Edit".
            EditSalesOrderLine_AssetSerialNoButton = New Button() With {.Caption = "Change Seria&l No", .Name = "EditSalesOrderLine_AssetSerialNo", .Height = 29, .IsDataAction = True}
            EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.SecurityGroup = "Asset Serial Number Edit"

            ' The IsDataAction flag differs between otherwise similar buttons. It is False for the
            ' asset type and stock-cage buttons and True for the serial number and undo buttons.
            ' Check it deliberately when copying a button definition.
            EditAsset_TypeUpdateButton = New Button() With {.Caption = "Change Asset Ty&pe", .Name = "EditAsset_TypeUpdate", .Height = 29, .IsDataAction = False}
            EditAsset_TypeUpdateButton.ControlPermissions.SecurityGroup = "Asset Type Update"

            ' The four ">>" buttons use height 23, the same value as the field boxes and combos,
            ' while the tab-level action buttons use 29. Each one uses the group named after the
            ' record kind in its Name rather than "Assets".
            Main_EditStockLocation_StockCageButton = New Button() With {.Caption = ">>", .Name = "EditStockLocation_StockCage", .Height = 23, .IsDataAction = False}
            ' "Stock Cages" is this button's group; the box showing the stock cage reference,
            ' StockLayerStockLocationFullNameTextBox, remains in "Assets".
            Main_EditStockLocation_StockCageButton.ControlPermissions.SecurityGroup = "Stock Cages"

            ' All four ">>" buttons share the same caption, so only their Name and the field
            ' holding them tell them apart.
            Main_EditServiceContractButton = New Button() With {.Caption = ">>", .Name = "EditServiceContract", .Height = 23, .IsDataAction = False}
            Main_EditServiceContractButton.ControlPermissions.SecurityGroup = "Service Contracts"

            ' The handling unit and dispatch pallet buttons use the "EditStockLocation_" Name
            ' prefix, like the stock cage button. The suffix names the kind of location.
            Main_EditStockLocation_HandlingUnitButton = New Button() With {.Caption = ">>", .Name = "EditStockLocation_HandlingUnit", .Height = 23, .IsDataAction = False}
            Main_EditStockLocation_HandlingUnitButton.ControlPermissions.SecurityGroup = "Handling Units"

            ' Its group, "Dispatch Pallets", differs from
            ' DispatchLayerStockLocationFullNameTextBox, which stays in "Assets".
            Main_EditStockLocation_DispatchPalletButton = New Button() With {.Caption = ">>", .Name = "EditStockLocation_DispatchPallet", .Height = 23, .IsDataAction = False}
            Main_EditStockLocation_DispatchPalletButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"

            ' Three controls carry the caption "Consignment Order Details >>" and the group
            ' "Consignment Order Details". They are this button and one dropdown item in each of
            ' the consignment orders and audit trail grids. A rename of that group touches all
            ' three.
            SalesOrderLine_AuditTrail_EditSalesOrderButton = New Button() With {.Caption = "Consignment Order Det&ails >>", .Name = "EditSalesOrder", .Height = 23, .IsDataAction = False}
            SalesOrderLine_AuditTrail_EditSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Details"

            ' Start Storage has no ampersand, while End Stor&age does. Both buttons are
            ' IsDataAction, use height 23 and sit in "Asset Storage", matching AssetStorageGrid
            ' and its tab.
            AssetStorage_AssetStorage_AddButton = New Button() With {.Caption = "Start Storage", .Name = "AssetStorage_Add", .Height = 23, .IsDataAction = True}
            AssetStorage_AssetStorage_AddButton.ControlPermissions.SecurityGroup = "Asset Storage"

            ' End Storage and Start Storage carry the same group and flags, so both actions are
            ' permissioned together.
            AssetStorage_AssetStorage_EndButton = New Button() With {.Caption = "End Stor&age", .Name = "AssetStorage_End", .Height = 23, .IsDataAction = True}
            AssetStorage_AssetStorage_EndButton.ControlPermissions.SecurityGroup = "Asset Storage"


            ' -------------------------------------------------------------
            ' Filter Combos
            ' -------------------------------------------------------------
            SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox = New ComboBox() With {.Name = "SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Filter combos set IsFilter and a design permission of Edit but, unlike the field
            ' controls, get no security group. Each is paired with a label flagged IsFilterLabel.
            ' The tab prefix in each Name keeps the three combos distinct, since all three select
            ' a consignment order.
            SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' The three filter labels share the caption "Consignment Order No:". Only the storage
            ' one adds " *", because only that combo is IsRequired.
            SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .Caption = "Consignment Order No:"}
            SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' The movement filter follows the same pattern as the audit trail filter: not
            ' required, with no group and Edit design permission.
            Movement_SalesOrderLineIDFilterComboBox = New ComboBox() With {.Name = "Movement_SalesOrderLineIDFilterComboBox", .IsFilter = True, .Height = 23}
            Movement_SalesOrderLineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            Movement_SalesOrderLineIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .Caption = "Consignment Order No:"}
            Movement_SalesOrderLineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' This is the only filter combo marked IsRequired. The asterisk in its label caption
            ' is literal text and is kept in step with this flag by hand, as it is for
            ' AssetSerialNoTextBox.
            AssetStorage_SalesOrderLineIDFilterComboBox = New ComboBox() With {.Name = "AssetStorage_SalesOrderLineIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            AssetStorage_SalesOrderLineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' If IsRequired is removed from the storage filter combo, drop the " *" from this
            ' caption too; nothing here derives one from the other.
            AssetStorage_SalesOrderLineIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .Caption = "Consignment Order No: *"}
            AssetStorage_SalesOrderLineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' -------------------------------------------------------------
            ' TEXTBOXES
            ' -------------------------------------------------------------
            AssetMatchTypeNameTextBox = New NonMaskedTextBox() With {.Name = "AssetMatchTypeNameTextBox", .Height = 23}
            ' Every field follows one pattern. A box or combo gets a Name equal to its field name,
            ' the "Assets" group and a design permission, then a label gets the caption and the
            ' same group. Seven fields are declared Edit: five combos (badge, label, manufacturer,
            ' year and model) plus the manufacturer and module serial number boxes. Every other
            ' field box is declared ReadOnly.
            AssetMatchTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetMatchTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The caption "Check In Status:" sits over AssetMatchTypeName. The consignment orders
            ' grid uses the same "Check In Status" heading for the same field, so rename both
            ' together.
            AssetMatchTypeNameTextBox_Label = New Label() With {.Caption = "Check In Status:"}
            AssetMatchTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This is the only field text box marked IsRequired, and its label carries " *" to
            ' match. It is also ReadOnly at design level, so the required value is one this box is
            ' not declared editable for.
            AssetSerialNoTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoTextBox", .IsRequired = True, .Height = 23}
            AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetSerialNoTextBox_Label = New Label() With {.Caption = "Serial No: *"}
            AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The asset status box shows AssetStatusName, the same field the consignment orders
            ' grid heads "Asset Status".
            AssetStatusNameTextBox = New NonMaskedTextBox() With {.Name = "AssetStatusNameTextBox", .Height = 23}
            AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetStatusNameTextBox_Label = New Label() With {.Caption = "Asset Status:"}
            AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The asset type name is ReadOnly, while EditAsset_TypeUpdateButton carries its own
            ' "Asset Type Update" group.
            AssetTypeNameTextBox = New NonMaskedTextBox() With {.Name = "AssetTypeNameTextBox", .Height = 23}
            AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetTypeNameTextBox_Label = New Label() With {.Caption = "Asset Type:"}
            AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The badge combo is declared Edit, and no items or data source are assigned to it in
            ' this constructor. The same holds for the label, manufacturer, year and model combos.
            BadgeClientIDComboBox = New ComboBox() With {.Name = "BadgeClientIDComboBox", .Height = 23}
            BadgeClientIDComboBox.ControlPermissions.SecurityGroup = "Assets"
            BadgeClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            BadgeClientIDComboBox_Label = New Label() With {.Caption = "Badge:"}
            BadgeClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The nullable Date type lets the box hold Nothing when an asset has no arrival date,
            ' rather than a default date. "dd MMM yyyy" prints a two-digit day, an abbreviated
            ' month name from the current culture and a four-digit year. The consignment orders
            ' grid's arrival date column uses the same pattern.
            CompositeDeliveryDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "CompositeDeliveryDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
            CompositeDeliveryDateTextBox.ControlPermissions.SecurityGroup = "Assets"
            CompositeDeliveryDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompositeDeliveryDateTextBox_Label = New Label() With {.Caption = "Arrival Date:"}
            CompositeDeliveryDateTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This is one of three ReadOnly client name boxes on the screen: consignment client,
            ' owner and suggested owner. Each has its own box and label.
            ConsignmentClientNameTextBox = New NonMaskedTextBox() With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
            ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ConsignmentClientNameTextBox_Label = New Label() With {.Caption = "Consignment Client:"}
            ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The conveyor location is shown as a ReadOnly name and, unlike the handling unit,
            ' stock cage and dispatch pallet locations, has no ">>" button in this constructor.
            ConveyorStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "ConveyorStockLocationNameTextBox", .Height = 23}
            ConveyorStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ConveyorStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ConveyorStockLocationNameTextBox_Label = New Label() With {.Caption = "Conveyor:"}
            ConveyorStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The critical failure category is display-only here: it is ReadOnly, in "Assets",
            ' with no related button.
            CriticalFailureCategoryNameTextBox = New NonMaskedTextBox() With {.Name = "CriticalFailureCategoryNameTextBox", .Height = 23}
            CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CriticalFailureCategoryNameTextBox_Label = New Label() With {.Caption = "Critical Failure Category:"}
            CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This box and Main_EditStockLocation_DispatchPalletButton name the same kind of
            ' location. The box is in "Assets" and the button is in "Dispatch Pallets".
            DispatchLayerStockLocationFullNameTextBox = New NonMaskedTextBox() With {.Name = "DispatchLayerStockLocationFullNameTextBox", .Height = 23}
            DispatchLayerStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            DispatchLayerStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            DispatchLayerStockLocationFullNameTextBox_Label = New Label() With {.Caption = "Dispatch Pallet Ref & Layer:"}
            DispatchLayerStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The handling unit name mirrors the dispatch pallet pattern: a ReadOnly box in
            ' "Assets", while its ">>" button is in "Handling Units".
            HandlingUnitStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "HandlingUnitStockLocationNameTextBox", .Height = 23}
            HandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            HandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            HandlingUnitStockLocationNameTextBox_Label = New Label() With {.Caption = "Handling Unit:"}
            HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The label combo is Edit, like the badge combo, and both name a client ID in their
            ' Name.
            LabelClientIDComboBox = New ComboBox() With {.Name = "LabelClientIDComboBox", .Height = 23}
            LabelClientIDComboBox.ControlPermissions.SecurityGroup = "Assets"
            LabelClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LabelClientIDComboBox_Label = New Label() With {.Caption = "Label:"}
            LabelClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' LocationNameTextBox, captioned "Stock Location:", is a separate field from
            ' StockLocationStockLocationNameTextBox further down, which has no label.
            LocationNameTextBox = New NonMaskedTextBox() With {.Name = "LocationNameTextBox", .Height = 23}
            LocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            LocationNameTextBox_Label = New Label() With {.Caption = "Stock Location:"}
            LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The manufacturer combo is Edit and is created empty, like every combo in this
            ' constructor.
            ManufacturerIDComboBox = New ComboBox() With {.Name = "ManufacturerIDComboBox", .Height = 23}
            ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Assets"
            ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufacturerIDComboBox_Label = New Label() With {.Caption = "Manufacturer:"}
            ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' MaxLength limits typed input to 50 characters. ModuleSerialNoTextBox below uses 20,
            ' and these two are the only text boxes given a MaxLength.
            ManufacturerSerialNoTextBox = New NonMaskedTextBox() With {.Name = "ManufacturerSerialNoTextBox", .MaxLength = 50, .Height = 23}
            ManufacturerSerialNoTextBox.ControlPermissions.SecurityGroup = "Assets"
            ManufacturerSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufacturerSerialNoTextBox_Label = New Label() With {.Caption = "Manufacturer Serial / GUID:"}
            ManufacturerSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The year combo gets no items here, so the range of years it offers is not fixed by
            ' this constructor.
            ManufactureYearComboBox = New ComboBox() With {.Name = "ManufactureYearComboBox", .Height = 23}
            ManufactureYearComboBox.ControlPermissions.SecurityGroup = "Assets"
            ManufactureYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ManufactureYearComboBox_Label = New Label() With {.Caption = "Year of Manufacture:"}
            ManufactureYearComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The model group box is ReadOnly, while AssetModelIDComboBox is Edit. Nothing in this
            ' constructor links the two, so a model change made in the combo does not update this
            ' box through this code.
            ModelGroupNameTextBox = New NonMaskedTextBox() With {.Name = "ModelGroupNameTextBox", .Height = 23}
            ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ModelGroupNameTextBox_Label = New Label() With {.Caption = "Model Group:"}
            ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The 20-character limit is narrower than the manufacturer serial's 50. Both serial
            ' number boxes are Edit, while the asset's own serial number box is ReadOnly.
            ModuleSerialNoTextBox = New NonMaskedTextBox() With {.Name = "ModuleSerialNoTextBox", .MaxLength = 20, .Height = 23}
            ModuleSerialNoTextBox.ControlPermissions.SecurityGroup = "Assets"
            ModuleSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ModuleSerialNoTextBox_Label = New Label() With {.Caption = "Module Serial No:"}
            ModuleSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The owner client name is ReadOnly and distinct from SuggestedOwnerClientNameTextBox
            ' below.
            OwnerClientNameTextBox = New NonMaskedTextBox() With {.Name = "OwnerClientNameTextBox", .Height = 23}
            OwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            OwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            OwnerClientNameTextBox_Label = New Label() With {.Caption = "Owner:"}
            OwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The type is a non-nullable Integer, unlike the nullable arrival date box. "d0"
            ' prints the plain digits with no separators or padding, so 104 shows as 104 and 12345
            ' as 12345. The grid columns for the same field pair "d0" with a digit pattern.
            SalesOrderNoTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "SalesOrderNoTextBox", .FormatString = "d0", .Height = 23}
            SalesOrderNoTextBox.ControlPermissions.SecurityGroup = "Assets"
            SalesOrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SalesOrderNoTextBox_Label = New Label() With {.Caption = "Consignment Order No:"}
            SalesOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' Main_EditServiceContractButton, in the "Service Contracts" group, names the same
            ' record as this box.
            ServiceContractNameTextBox = New NonMaskedTextBox() With {.Name = "ServiceContractNameTextBox", .Height = 23}
            ServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ServiceContractNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ServiceContractNameTextBox_Label = New Label() With {.Caption = "Service Contract:"}
            ServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The stock cage reference and layer appear here as one full name. The movement grid's
            ' "To Stock Cage" column shows a full location name in the same way.
            StockLayerStockLocationFullNameTextBox = New NonMaskedTextBox() With {.Name = "StockLayerStockLocationFullNameTextBox", .Height = 23}
            StockLayerStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            StockLayerStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            StockLayerStockLocationFullNameTextBox_Label = New Label() With {.Caption = "Stock Cage Ref & Layer:"}
            StockLayerStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This is the only field box created without a paired label, so this constructor gives
            ' it no caption.
            StockLocationStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "StockLocationStockLocationNameTextBox", .Height = 23}
            StockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            StockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The suggested owner is ReadOnly and sits beside OwnerClientNameTextBox only by
            ' naming, not by any link made in this code.
            SuggestedOwnerClientNameTextBox = New NonMaskedTextBox() With {.Name = "SuggestedOwnerClientNameTextBox", .Height = 23}
            SuggestedOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            SuggestedOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SuggestedOwnerClientNameTextBox_Label = New Label() With {.Caption = "Suggested Owner:"}
            SuggestedOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The workflow type name is ReadOnly in "Assets" and ends the text box block.
            WorkflowTypeNameTextBox = New NonMaskedTextBox() With {.Name = "WorkflowTypeNameTextBox", .Height = 23}
            WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            WorkflowTypeNameTextBox_Label = New Label() With {.Caption = "Workflow:"}
            WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' -------------------------------------------------------------
            ' DROPDOWNS
            ' -------------------------------------------------------------

            AssetModelIDComboBox = New ComboBox() With {.Name = "AssetModelIDComboBox", .Height = 23}
            ' The model combo sits in its own block but follows the same pattern as the other
            ' editable combos: Edit permission, "Assets" group, and no items.
            AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Assets"
            AssetModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' "Model:" is the caption for AssetModelIDComboBox; ModelGroupNameTextBox carries the
            ' related "Model Group:" caption.
            AssetModelIDComboBox_Label = New Label() With {.Caption = "Model:"}
            AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' -------------------------------------------------------------
            ' LABELS
            ' -------------------------------------------------------------

            CurrentConsignment_Label = New Label() With {.Caption = "Current Consignment"}
            '-------------------------------------------------------------
            ' GRIDS
            '-------------------------------------------------------------

            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Every grid begins with the same six COLUMN_ entries for valid, changed, deleted,
            ' error flag, error button and error text. All are InbuiltText with no caption and
            ' PermissionType.None. Only COLUMN_ERRORBUTTON passes 21 as its fourth argument and is
            ' pinned left. The four grids define these six identically, so a new grid here would
            ' copy them unchanged.
            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORBUTTON is the only bookkeeping column with a number and a pin position.
            ' The other five pass Nothing and PinnedColumnPosition.None.
            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.InbuiltText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Columns with no caption, no group and PermissionType.None carry row keys and flags
            ' rather than display text. SalesOrderLineID is also the key field passed to this
            ' Grid. IsLast and HasDispatchOrderID are handed to the delete column and a menu item
            ' further down, so these lines must run before those.
            SalesOrderLine_ByAssetIDGrid_Columns.AssetID = New GridColumn(SalesOrderLine_ByAssetID.Fields.ASSETID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.AssetInstanceID = New GridColumn(SalesOrderLine_ByAssetID.Fields.ASSETINSTANCEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.DispatchOrderID = New GridColumn(SalesOrderLine_ByAssetID.Fields.DISPATCHORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Has... columns use ColumnType.Boolean. Each one is passed as the last argument
            ' of a single menu item below, tying that item to a per-row True or False value.
            SalesOrderLine_ByAssetIDGrid_Columns.HasDispatchOrderID = New GridColumn(SalesOrderLine_ByAssetID.Fields.HASDISPATCHORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.HasTransferFromSalesOrderID = New GridColumn(SalesOrderLine_ByAssetID.Fields.HASTRANSFERFROMSALESORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsLast is the Boolean passed to DeleteSalesOrderLineButton, so it must be assigned
            ' before that column is constructed.
            SalesOrderLine_ByAssetIDGrid_Columns.IsLast = New GridColumn(SalesOrderLine_ByAssetID.Fields.ISLAST, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_ByAssetID.Fields.SALESORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_ByAssetID.Fields.SALESORDERLINEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TrafficLightID is hidden here and in AssetStorageGrid, as a TextBox column with
            ' PermissionType.None.
            SalesOrderLine_ByAssetIDGrid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_ByAssetID.Fields.TRAFFICLIGHTID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Display columns pass a caption containing vbCrLf for a two-line header,
            ' PermissionType.ReadOnly and the "Assets" group. Numeric columns such as this one
            ' also pass "################0" and "d0". In .NET custom numeric format terms, "#" is
            ' an optional digit and the final "0" a required one, so zero prints as 0 and 5123 as
            ' 5123.
            SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_ByAssetID.Fields.SALESORDERNO, ColumnType.TextBox, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Text display columns pass Nothing as the fourth argument and a number as the
            ' eleventh, 50 here. Those numbers vary per column and are kept exactly as given.
            SalesOrderLine_ByAssetIDGrid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_ByAssetID.Fields.CONSIGNMENTCLIENTNAME, ColumnType.InbuiltText, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderTypeName = New GridColumn(SalesOrderLine_ByAssetID.Fields.SALESORDERTYPENAME, ColumnType.InbuiltText, "Consignment" & vbCrLf & "Order Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrderLine_ByAssetID.Fields.WEIGHBRIDGETICKETNAME, ColumnType.InbuiltText, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The arrival date is an InbuiltText column with "dd MMM yyyy" in both format
            ' positions, matching CompositeDeliveryDateTextBox, and is centred. The number and
            ' date columns pass their numeric fourth argument, 60 or 90, instead of the eleventh.
            SalesOrderLine_ByAssetIDGrid_Columns.CompositeDeliveryDate = New GridColumn(SalesOrderLine_ByAssetID.Fields.COMPOSITEDELIVERYDATE, ColumnType.InbuiltText, "Order Arrival" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Separator columns use ColumnType.Separator with 5 as the fourth argument and no
            ' field. Their names only need to be unique among the holder's fields; the numeric
            ' suffixes have no use in this constructor.
            SalesOrderLine_ByAssetIDGrid_Columns.PostSeparator104184 = New GridColumn("PostSeparator104184", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_ByAssetID.Fields.SERVICECONTRACTNAME, ColumnType.InbuiltText, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "Check In Status" matches the caption of AssetMatchTypeNameTextBox_Label, since both
            ' show AssetMatchTypeName.
            SalesOrderLine_ByAssetIDGrid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_ByAssetID.Fields.ASSETMATCHTYPENAME, ColumnType.InbuiltText, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_ByAssetID.Fields.ASSETSTATUSNAME, ColumnType.InbuiltText, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Pre and a Post separator bracket the tracking code and return reason columns,
            ' setting them apart from the status columns before and the count columns after.
            SalesOrderLine_ByAssetIDGrid_Columns.PreSeparator134387 = New GridColumn("PreSeparator134387", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.TrackingCode = New GridColumn(SalesOrderLine_ByAssetID.Fields.TRACKINGCODE, ColumnType.InbuiltText, "Tracking Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 28, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.ReturnReasonName = New GridColumn(SalesOrderLine_ByAssetID.Fields.RETURNREASONNAME, ColumnType.InbuiltText, "Return Reason", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ByAssetIDGrid_Columns.PostSeparator134386 = New GridColumn("PostSeparator134386", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The caps count is right-aligned, with the same digit pattern and "d0" format as the
            ' order number, which is left-aligned.
            SalesOrderLine_ByAssetIDGrid_Columns.NoOfCaps = New GridColumn(SalesOrderLine_ByAssetID.Fields.NOOFCAPS, ColumnType.TextBox, "No of Caps" & vbCrLf & "Replaced", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The dispatch order number is shown as text from DispatchOrderNoText. The movement
            ' grid instead uses a numeric DispatchOrderNo column with the digit pattern.
            SalesOrderLine_ByAssetIDGrid_Columns.DispatchOrderNoText = New GridColumn(SalesOrderLine_ByAssetID.Fields.DISPATCHORDERNOTEXT, ColumnType.InbuiltText, "Dispatch" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLine_ByAssetIDGrid_Columns.PostSeparator105398 = New GridColumn("PostSeparator105398", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsInStock is the only captioned Boolean in this grid, headed "Current?" and centred.
            ' The other Boolean columns have no caption.
            SalesOrderLine_ByAssetIDGrid_Columns.IsInStock = New GridColumn(SalesOrderLine_ByAssetID.Fields.ISINSTOCK, ColumnType.Boolean, "Current?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The delete column is a Button captioned "X", pinned right, with Edit permission, in
            ' "Asset Delete", and passes True as its eighth argument like the storage grid's
            ' delete column. IsLast is passed last, tying the button to that per-row flag. Its
            ' upper-case name is prefixed with the grid name, which keeps it distinct from
            ' ASSETSTORAGEGRID_DELETEBUTTON.
            SalesOrderLine_ByAssetIDGrid_Columns.DeleteSalesOrderLineButton = New GridColumn("SALESORDERLINE_BYASSETIDGRID_DELETESALESORDERLINEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Asset Delete", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, SalesOrderLine_ByAssetIDGrid_Columns.IsLast)

            ' Each dropdown menu item takes an id, a caption, Nothing, the owning column name
            ' "GridDropdownButton" (the same name given to the dropdown column below), a security
            ' group, two Booleans, a menu item type, Nothing and an optional Boolean flag column.
            ' This item passes True as its first Boolean and Nothing as its flag.
            Dim GRID_SALESORDERLINE_BYASSETIDGRID_EDITSALESORDERBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_BYASSETIDGRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
            ' The group "Dispatch Order Detail" is singular, while "Consignment Order Details" is
            ' plural. Both are literal strings, so reuse them exactly as written.
            ' HasDispatchOrderID ties this item to that row's flag.
            Dim GRID_SALESORDERLINE_BYASSETIDGRID_EDITDISPATCHORDERBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_BYASSETIDGRID_EDITDISPATCHORDERBUTTON", "Dispatch Order Details >>", Nothing, "GridDropdownButton", "Dispatch Order Detail", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_ByAssetIDGrid_Columns.HasDispatchOrderID)
            ' The audit trail item is in the plain "Assets" group and passes no flag column,
            ' unlike the dispatch order item before it.
            Dim GRID_SALESORDERLINE_BYASSETIDGRID_VIEWSALESORDERLINE_AUDITTRAILBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_BYASSETIDGRID_VIEWSALESORDERLINE_AUDITTRAILBUTTON", "Audit Trail >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)

            ' The dropdown column is pinned right, captioned "View Related >>", placed in
            ' "Universal Full Access", and receives the three items in list order. Unlike the
            ' audit trail and movement dropdowns, it passes Nothing rather than a HasDropdown
            ' column as its last argument.
            SalesOrderLine_ByAssetIDGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.GridDropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {GRID_SALESORDERLINE_BYASSETIDGRID_EDITSALESORDERBUTTON, GRID_SALESORDERLINE_BYASSETIDGRID_EDITDISPATCHORDERBUTTON, GRID_SALESORDERLINE_BYASSETIDGRID_VIEWSALESORDERLINE_AUDITTRAILBUTTON}, Nothing, Nothing, Nothing)

            ' The Grid receives its name, the Type of the column holder rather than the column
            ' objects, the key field SALESORDERLINEID, Edit permission and the "Assets" group. Its
            ' seventh argument is True, as for AssetStorageGrid, whereas the audit trail and
            ' movement grids pass False there.
            SalesOrderLine_ByAssetIDGrid = New Grid("SalesOrderLine_ByAssetIDGrid",
                                GetType(Fields.SalesOrderLine_ByAssetIDGrid_Columns),
                                SalesOrderLine_ByAssetID.Fields.SALESORDERLINEID, PermissionType.Edit, False, False, True, False, False, False, "Assets", False, Nothing, Nothing, Nothing, False, False)

            ' The audit trail grid repeats the same six bookkeeping columns as the consignment
            ' orders grid, argument for argument.
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.InbuiltText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The audit trail holds twelve hidden ID columns and eleven hidden Has... Booleans.
            ' Each of the ten menu items below takes one of those Booleans, and HasDropdown goes
            ' to the dropdown column itself.
            SalesOrderLine_AuditTrailGrid_Columns.AssetID = New GridColumn(SalesOrderLine_AuditTrail.Fields.ASSETID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.AssetServiceItemID = New GridColumn(SalesOrderLine_AuditTrail.Fields.ASSETSERVICEITEMID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' DestructionCertificateID pairs with HasDestructionCertificateID, the flag for the
            ' "Certificate of Destruction >>" item.
            SalesOrderLine_AuditTrailGrid_Columns.DestructionCertificateID = New GridColumn(SalesOrderLine_AuditTrail.Fields.DESTRUCTIONCERTIFICATEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.DispatchOrderID = New GridColumn(SalesOrderLine_AuditTrail.Fields.DISPATCHORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.FileRefID = New GridColumn(SalesOrderLine_AuditTrail.Fields.FILEREFID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasDestructionCertificateID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASDESTRUCTIONCERTIFICATEID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasDispatchOrderID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASDISPATCHORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasDropdown is the Boolean handed to the whole dropdown column rather than to any
            ' one item.
            SalesOrderLine_AuditTrailGrid_Columns.HasDropdown = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASDROPDOWN, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasFileRefID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASFILEREFID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasNotes has no ID column of the same name. The notes item's id,
            ' "EDITASSETSERVICEITEM_NOTESBUTTON", instead matches the hidden AssetServiceItemID
            ' column.
            SalesOrderLine_AuditTrailGrid_Columns.HasNotes = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASNOTES, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasRepatAssetActionID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASREPATASSETACTIONID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasReverseRepairChildAssetID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASREVERSEREPAIRCHILDASSETID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasReverseRepairParentAssetID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASREVERSEREPAIRPARENTASSETID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasSalesOrderID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASSALESORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasSalesOrderLineFileID and HasFileRefID are separate flags, one each for the two
            ' photo items.
            SalesOrderLine_AuditTrailGrid_Columns.HasSalesOrderLineFileID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASSALESORDERLINEFILEID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.HasServiceContractID = New GridColumn(SalesOrderLine_AuditTrail.Fields.HASSERVICECONTRACTID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.RepatAssetActionID = New GridColumn(SalesOrderLine_AuditTrail.Fields.REPATASSETACTIONID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.ReverseRepairChildAssetID = New GridColumn(SalesOrderLine_AuditTrail.Fields.REVERSEREPAIRCHILDASSETID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.ReverseRepairParentAssetID = New GridColumn(SalesOrderLine_AuditTrail.Fields.REVERSEREPAIRPARENTASSETID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_AuditTrail.Fields.SALESORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineFileID = New GridColumn(SalesOrderLine_AuditTrail.Fields.SALESORDERLINEFILEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_AuditTrail.Fields.SALESORDERLINEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_AuditTrail.Fields.SERVICECONTRACTID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Two display columns come before the action text: the order number and the receipt
            ' reference. Both copy the consignment orders grid's definitions for the same field
            ' names.
            SalesOrderLine_AuditTrailGrid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_AuditTrail.Fields.SALESORDERNO, ColumnType.TextBox, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrderLine_AuditTrail.Fields.WEIGHBRIDGETICKETNAME, ColumnType.InbuiltText, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The headers "Action" and "Action By" sit over AuditName and AuditText respectively,
            ' and both are ReadOnly in "Assets".
            SalesOrderLine_AuditTrailGrid_Columns.AuditName = New GridColumn(SalesOrderLine_AuditTrail.Fields.AUDITNAME, ColumnType.InbuiltText, "Action", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 1085, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_AuditTrailGrid_Columns.AuditText = New GridColumn(SalesOrderLine_AuditTrail.Fields.AUDITTEXT, ColumnType.InbuiltText, "Action By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ShortNotes is the only notes field shown in the grid. The notes menu item is tied to
            ' HasNotes, not to this column.
            SalesOrderLine_AuditTrailGrid_Columns.ShortNotes = New GridColumn(SalesOrderLine_AuditTrail.Fields.SHORTNOTES, ColumnType.InbuiltText, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The ten menu items are passed to the dropdown column in the same order they are
            ' declared here. Each one passes a Has... column as its last argument, so every item
            ' in this menu is tied to a per-row flag.
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITSALESORDERBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasSalesOrderID)
            ' The service contract item uses "Service Contracts", the same group as
            ' Main_EditServiceContractButton.
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITSERVICECONTRACTBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITSERVICECONTRACTBUTTON", "Service Contract >>", Nothing, "GridDropdownButton", "Service Contracts", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasServiceContractID)
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITDISPATCHORDERBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITDISPATCHORDERBUTTON", "Dispatch Order Details >>", Nothing, "GridDropdownButton", "Dispatch Order Detail", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasDispatchOrderID)
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITASSETSERVICEITEM_NOTESBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITASSETSERVICEITEM_NOTESBUTTON", "Processing Notes >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasNotes)
            ' The destruction certificate item has its own group, "Destruction Certificates",
            ' separate from the two destruction undo buttons' groups.
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITDESTRUCTIONCERTIFICATEBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITDESTRUCTIONCERTIFICATEBUTTON", "Certificate of Destruction >>", Nothing, "GridDropdownButton", "Destruction Certificates", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasDestructionCertificateID)
            ' This is the only item in this menu passed True as its first Boolean. The other media
            ' item, "View Photo / Video", has no ">>" in its caption and uses HasFileRefID instead
            ' of HasSalesOrderLineFileID.
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_VIEWSALESORDERLINEFILEBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_VIEWSALESORDERLINEFILEBUTTON", "View Photo >>", Nothing, "GridDropdownButton", "Assets", True, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasSalesOrderLineFileID)
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_VIEWFILEREFBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_VIEWFILEREFBUTTON", "View Photo / Video", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasFileRefID)
            ' The reverse repair items point both ways: parent ("Reverse Repaired from Asset") and
            ' child ("Reverse Repair Asset"). Each has its own ID and flag column, and both sit in
            ' "Assets".
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRPARENTASSETBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRPARENTASSETBUTTON", "Reverse Repaired from Asset >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasReverseRepairParentAssetID)
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRCHILDASSETIDBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRCHILDASSETIDBUTTON", "Reverse Repair Asset >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasReverseRepairChildAssetID)
            ' The repatriation item uses its own "Asset Repatriation" group, unlike the other
            ' asset-related items, which use "Assets".
            Dim GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREPATASSETACTIONBUTTON As New DropDownButtonMenuItem("SALESORDERLINE_AUDITTRAILGRID_EDITREPATASSETACTIONBUTTON", "Repat Asset Import >>", Nothing, "GridDropdownButton", "Asset Repatriation", False, False, DropDownButtonMenuItemType.Standard, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasRepatAssetActionID)

            ' The dropdown column has the same pinning, caption and group as the consignment
            ' orders one, but lists all ten items and passes HasDropdown as its last argument.
            SalesOrderLine_AuditTrailGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.GridDropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {GRID_SALESORDERLINE_AUDITTRAILGRID_EDITSALESORDERBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITSERVICECONTRACTBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITDISPATCHORDERBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITASSETSERVICEITEM_NOTESBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITDESTRUCTIONCERTIFICATEBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_VIEWSALESORDERLINEFILEBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_VIEWFILEREFBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRPARENTASSETBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRCHILDASSETIDBUTTON, GRID_SALESORDERLINE_AUDITTRAILGRID_EDITREPATASSETACTIONBUTTON}, Nothing, Nothing, SalesOrderLine_AuditTrailGrid_Columns.HasDropdown)

            ' The audit trail grid is keyed on SALESORDERLINEID, like the consignment orders grid,
            ' and passes False in the seventh position, where that grid passes True.
            SalesOrderLine_AuditTrailGrid = New Grid("SalesOrderLine_AuditTrailGrid",
                                GetType(SalesOrderLine_AuditTrailGrid_Columns),
                                SalesOrderLine_AuditTrail.Fields.SALESORDERLINEID, PermissionType.Edit, False, False, False, False, False, False, "Assets", False, Nothing, Nothing, Nothing, False, False)


            '-------------------------------------------------------------
            'EMBEDDED GRIDS
            '-------------------------------------------------------------

            MovementGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The movement grid starts with the same six bookkeeping columns, with
            ' COLUMN_ERRORBUTTON again pinned left with 21.
            MovementGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.InbuiltText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Among the movement grid's hidden IDs, MovementID is the Grid key. DispatchOrderID,
            ' ChargeableDispatchOrderID and StocktakeID each pair with a Has... flag used by
            ' exactly one menu item below.
            MovementGrid_Columns.AssetID = New GridColumn(Movement_AssetList.Fields.ASSETID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.ChargeableDispatchOrderID = New GridColumn(Movement_AssetList.Fields.CHARGEABLEDISPATCHORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.DispatchOrderID = New GridColumn(Movement_AssetList.Fields.DISPATCHORDERID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.HasChargeableDispatchOrderID = New GridColumn(Movement_AssetList.Fields.HASCHARGEABLEDISPATCHORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.HasDispatchOrderID = New GridColumn(Movement_AssetList.Fields.HASDISPATCHORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasDropdown goes to the dropdown column, as in the audit trail grid.
            MovementGrid_Columns.HasDropdown = New GridColumn(Movement_AssetList.Fields.HASDROPDOWN, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.HasStocktakeID = New GridColumn(Movement_AssetList.Fields.HASSTOCKTAKEID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.MovementID = New GridColumn(Movement_AssetList.Fields.MOVEMENTID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.SalesOrderLineID = New GridColumn(Movement_AssetList.Fields.SALESORDERLINEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.StocktakeID = New GridColumn(Movement_AssetList.Fields.STOCKTAKEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The movement type heads the visible columns. The "From Stock Item" and "To Stock
            ' Cage" headers are worded differently, though both columns show full location names.
            MovementGrid_Columns.MovementTypeName = New GridColumn(Movement_AssetList.Fields.MOVEMENTTYPENAME, ColumnType.InbuiltText, "Movement" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.FromStockLocationFullName = New GridColumn(Movement_AssetList.Fields.FROMSTOCKLOCATIONFULLNAME, ColumnType.InbuiltText, "From Stock Item" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 154, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.ToStockLocationFullName = New GridColumn(Movement_AssetList.Fields.TOSTOCKLOCATIONFULLNAME, ColumnType.InbuiltText, "To Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 154, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.ConsignmentClientName = New GridColumn(Movement_AssetList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.InbuiltText, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The consignment order number uses the same digit pattern and "d0" format, and the
            ' same left alignment, as SalesOrderNo in the other two grids.
            MovementGrid_Columns.SalesOrderNo = New GridColumn(Movement_AssetList.Fields.SALESORDERNO, ColumnType.TextBox, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            MovementGrid_Columns.ServiceContractName = New GridColumn(Movement_AssetList.Fields.SERVICECONTRACTNAME, ColumnType.InbuiltText, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.PostSeparator121744 = New GridColumn("PostSeparator121744", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The dispatch and chargeable dispatch numbers use the same digit pattern and "d0" as
            ' order numbers but are right-aligned.
            MovementGrid_Columns.DispatchOrderNo = New GridColumn(Movement_AssetList.Fields.DISPATCHORDERNO, ColumnType.TextBox, "Picked on" & vbCrLf & "Dispatch Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            MovementGrid_Columns.ChargeableDispatchOrderNo = New GridColumn(Movement_AssetList.Fields.CHARGEABLEDISPATCHORDERNO, ColumnType.TextBox, "Chargeable" & vbCrLf & "Dispatch Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The stocktake reference is text; its record is reached through the stocktake item
            ' tied to HasStocktakeID.
            MovementGrid_Columns.StocktakeRef = New GridColumn(Movement_AssetList.Fields.STOCKTAKEREF, ColumnType.InbuiltText, "Stocktake Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MovementGrid_Columns.PostSeparator130845 = New GridColumn("PostSeparator130845", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "Movement By" shows AddedText, the same field name that the storage grid heads
            ' "Added By".
            MovementGrid_Columns.AddedText = New GridColumn(Movement_AssetList.Fields.ADDEDTEXT, ColumnType.InbuiltText, "Movement By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The stocktake item is passed True as its first Boolean, like the first item of the
            ' consignment orders menu. Both dispatch items below use the "Dispatch Order Detail"
            ' group.
            Dim GRID_MOVEMENTGRID_EDITSTOCKTAKEBUTTON As New DropDownButtonMenuItem("MOVEMENTGRID_EDITSTOCKTAKEBUTTON", "Stocktake >>", Nothing, "GridDropdownButton", "Stocktake", True, False, DropDownButtonMenuItemType.Standard, Nothing, MovementGrid_Columns.HasStocktakeID)
            Dim GRID_MOVEMENTGRID_EDITDISPATCHORDERBUTTON As New DropDownButtonMenuItem("MOVEMENTGRID_EDITDISPATCHORDERBUTTON", "Picked on Dispatch Order >>", Nothing, "GridDropdownButton", "Dispatch Order Detail", False, False, DropDownButtonMenuItemType.Standard, Nothing, MovementGrid_Columns.HasDispatchOrderID)
            ' The chargeable dispatch item is tied to HasChargeableDispatchOrderID, separate from
            ' the picked-on item's HasDispatchOrderID, so the two can differ per row.
            Dim GRID_MOVEMENTGRID_EDITCHARGEABLEDISPATCHORDERBUTTON As New DropDownButtonMenuItem("MOVEMENTGRID_EDITCHARGEABLEDISPATCHORDERBUTTON", "Chargeable Dispatch Order >>", Nothing, "GridDropdownButton", "Dispatch Order Detail", False, False, DropDownButtonMenuItemType.Standard, Nothing, MovementGrid_Columns.HasChargeableDispatchOrderID)

            ' The dropdown column lists the three items in declaration order and passes
            ' HasDropdown last, matching the audit trail pattern.
            MovementGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.GridDropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {GRID_MOVEMENTGRID_EDITSTOCKTAKEBUTTON, GRID_MOVEMENTGRID_EDITDISPATCHORDERBUTTON, GRID_MOVEMENTGRID_EDITCHARGEABLEDISPATCHORDERBUTTON}, Nothing, Nothing, MovementGrid_Columns.HasDropdown)

            ' The movement grid is keyed on MOVEMENTID, so each row is one movement, and it passes
            ' False in the seventh position.
            MovementGrid = New Grid("MovementGrid",
                                    GetType(MovementGrid_Columns),
                                    Movement_AssetList.Fields.MOVEMENTID, PermissionType.Edit, False, False, False, False, False, False, "Assets", False, Nothing, Nothing, Nothing, False, False)

            ' The storage grid starts with the same six bookkeeping columns as the other grids.
            AssetStorageGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.InbuiltText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.InbuiltText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' AssetStorageID is both a hidden column and this Grid's key. SalesOrderLineID and
            ' TrafficLightID are also hidden, as TextBox columns with PermissionType.None.
            AssetStorageGrid_Columns.AssetStorageID = New GridColumn(AssetStorage.Fields.ASSETSTORAGEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.SalesOrderLineID = New GridColumn(AssetStorage.Fields.SALESORDERLINEID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.TrafficLightID = New GridColumn(AssetStorage.Fields.TRAFFICLIGHTID, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' StartDate and EndDate are the only data columns in these grids declared Edit. Both
            ' are InbuiltDate columns in "Asset Storage", with two bound strings in the twelfth
            ' and thirteenth positions and "dd/MM/yyyy" formatting (two-digit day, two-digit month
            ' and four-digit year joined by slashes). Only StartDate passes True as its tenth
            ' argument.
            AssetStorageGrid_Columns.StartDate = New GridColumn(AssetStorage.Fields.STARTDATE, ColumnType.InbuiltDate, "Start Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, "01/01/1900", "01/01/2050", "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
            ' EndDate copies StartDate's definition except for its caption, the field and False in
            ' the tenth position.
            AssetStorageGrid_Columns.EndDate = New GridColumn(AssetStorage.Fields.ENDDATE, ColumnType.InbuiltDate, "End Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, "01/01/1900", "01/01/2050", "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
            ' Storage days is the only column with ColumnSummaryType.Sum, formatted "n0". The
            ' summary is the plain sum of the row values: rows of 12 and 1230 days total 1242,
            ' printed as 1,242 with the current culture's group separator and no decimals.
            AssetStorageGrid_Columns.AssetStorageDays = New GridColumn(AssetStorage.Fields.ASSETSTORAGEDAYS, ColumnType.TextBox, "Storage" & vbCrLf & "Days", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' "Added By" and "Last Updated By" are ReadOnly text columns in "Assets", while the
            ' date columns beside them are in "Asset Storage".
            AssetStorageGrid_Columns.AddedText = New GridColumn(AssetStorage.Fields.ADDEDTEXT, ColumnType.InbuiltText, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.LastUpdatedText = New GridColumn(AssetStorage.Fields.LASTUPDATEDTEXT, ColumnType.InbuiltText, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The storage delete column matches the consignment orders delete column in type,
            ' caption, pinning and the True eighth argument. It differs in being in "Asset
            ' Storage" and passing Nothing as its last argument, so it is not tied to a per-row
            ' flag.
            AssetStorageGrid_Columns.DeleteButton = New GridColumn("ASSETSTORAGEGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The storage grid is keyed on ASSETSTORAGEID and placed in "Asset Storage". It is the
            ' only grid passing True in the twelfth position, right after the group string, and it
            ' shares True in the seventh with the consignment orders grid.
            AssetStorageGrid = New Grid("AssetStorageGrid",
                                        GetType(AssetStorageGrid_Columns),
                                        AssetStorage.Fields.ASSETSTORAGEID, PermissionType.Edit, False, False, True, False, False, False, "Asset Storage", True, Nothing, Nothing, Nothing, False, False)

            ' -------------------------------------------------------------
            ' Tabs
            ' -------------------------------------------------------------


            Tabs = New TabStrip(New List(Of Tab)({MainTab,
                                                  SalesOrderLine_ByAssetIDTab,
                                                  SalesOrderLine_AuditTrailTab,
                                                  MovementTab,
                                                  AssetStorageTab}), "Main")

            ' The tab strip receives the five tabs in list order, along with "Main", which matches
            ' MainTab's Name; reordering the list changes the order it is given. The stored
            ' configuration is passed only after the strip exists, which is why _cfg was assigned
            ' at the top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class
End Namespace
