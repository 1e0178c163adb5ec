' Builds, in one constructor pass, the controls for a screen that selects assets for a
' repatriation transfer. These are header labels, a collapsible filter panel with its buttons,
' filter inputs with caption labels, save, cancel and navigation buttons, one main tab, and an
' asset grid whose columns sit in the nested Grid_Columns structure. Nothing here loads data or
' handles events; the class creates and configures objects and exposes them through properties for
' other code to lay out and bind. Access is set on each control through ControlPermissions, as a
' design permission type, a security-group name or both. The constructor order matters: columns
' come before the menu and grid that use them, the tab before its strip, and the configuration
' before the closing key-handler call.
Namespace SalesOrderLine_RepatriationTransfer.Details
''' <summary>
''' Implements IFields, so code written against that interface can reach this screen's controls.
''' Every control is created once in the constructor and kept in a public auto-property; each
''' property has a setter, so outside code can swap a control after construction.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Configuration received by the constructor. Within this class its only use is the final call
    ''' that installs custom key handlers on the tab strip, which is why it is stored before
    ''' anything else is built.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Header labels: a title with a fixed caption, a subtitle created without a caption, and a
    ''' right-aligned line showing the signed-in user as it was when this object was built.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Filter panel controls. The "&lt;&lt;" and "&gt;&gt;" buttons sit with the expanded and
    ''' collapsed "Filters" labels, and the collapsed label draws its text vertically. Filter and
    ''' Clear act on the filter inputs declared further down, and the validation label sits
    ''' alongside them.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Validation text area in the filter panel; created with a yellow tone and a read-only design
    ''' permission, like the two "Filters" labels.
    ''' </summary>
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Nullable and given a fixed starting value, so a caller can replace it or set it to Nothing.
    ''' No code in this class reads it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5032

    ''' <summary>
    ''' Tab strip holding the single MainTab; it is built near the end of the constructor because it
    ''' needs the tab object to exist first.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    ''' <summary>
    ''' The only tab on this screen; its access is tied to the transfer security group.
    ''' </summary>
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab

    ''' <summary>
    ''' Save is flagged as a data action and carries the transfer security group. Cancel sets
    ''' neither, and both buttons are taken out of the default tab stops.
    ''' </summary>
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Navigation button toward the consignment order. It is marked as not a data action, and it is
    ''' gated by the order-details security group rather than the transfer group used by Save.
    ''' </summary>
    Public Property EditSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Bulk button that adds all assets for transfer. Like Save it is a data action under the
    ''' transfer security group, but its height of 23 matches the filter inputs rather than the
    ''' 29-high panel buttons.
    ''' </summary>
    Public Property Main_SalesOrderTransferLine_AddAllButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Each filter input is paired with a caption label. The five whose captions end in an asterisk
    ''' (owner client, repatriated-from client, location, asset status and asset type) are exactly
    ''' the five created with IsRequired, so keep the asterisk and the flag in step when changing
    ''' either.
    ''' </summary>
    Public Property OwnerClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property OwnerClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Its label reads "Repatriated From Client", so on screen this combo box picks the client the
    ''' assets come from. The owner combo box above picks the new client.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Required location filter; unlike the two client filters above it, it is read-only at design
    ''' level.
    ''' </summary>
    Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Free-text filter on handling unit name. It is the only filter whose permissions also depend
    ''' on which application instance is running.
    ''' </summary>
    Public Property HandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property HandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Required, read-only asset status filter. Its name carries the Filter prefix and matches the
    ''' hidden FilterAssetStatusID grid column, not the visible AssetStatusName column.
    ''' </summary>
    Public Property FilterAssetStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FilterAssetStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Required asset type filter. AssetTypeID also exists as a hidden grid column, while the grid
    ''' shows AssetTypeName.
    ''' </summary>
    Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Optional model filter. It and the manufacturer, service contract and critical failure
    ''' category filters below it follow one pattern: a combo box with no IsRequired and read-only
    ''' design permission.
    ''' </summary>
    Public Property AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ManufacturerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property CurrentServiceContractIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CurrentServiceContractIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property CriticalFailureCategoryIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CriticalFailureCategoryIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The consignment-order filter is a text box plus a "&gt;&gt;" button rather than a combo box,
    ''' and the chosen order's numeric ID is kept apart in CurrentSalesOrderID. Nothing in this
    ''' class keeps the text and the ID in step.
    ''' </summary>
    Public Property CurrentSalesOrderIDFilterSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CurrentSalesOrderID As Integer?
    Public Property CurrentSalesOrderIDFilterSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property CurrentSalesOrderIDFilterSelector_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Serial-number text filter; the grid shows serial numbers in AssetSerialNo, the first visible
    ''' data column.
    ''' </summary>
    Public Property AssetSerialNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property AssetSerialNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Stock-cage text filter. It matches the hidden StockCageStockLocationName text column, while
    ''' the visible location column is the stock layer's full name.
    ''' </summary>
    Public Property StockCageStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockCageStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Check-box filter whose caption asks whether to exclude pending transfers. A hidden Boolean
    ''' grid column of the same base name, IsNotPendingTransfer, exists in Grid_Columns.
    ''' </summary>
    Public Property IsNotPendingTransferFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsNotPendingTransferFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Nullable state, each set to Nothing explicitly. Nothing means "not set", which differs from
    ''' 0 or False: a LocationID of 0 is a value, while Nothing means no location at all. The
    ''' constructor never assigns these, so they stay Nothing until other code sets them.
    ''' </summary>
    Public Property ConsignmentClientID As Integer? = Nothing
    Public Property IsOpenTransfer As Boolean? = Nothing
    Public Property LocationID As Integer? = Nothing
    Public Property RepatriatedFromClientID As Integer? = Nothing
    Public Property SalesOrderFullName As String = Nothing
    Public Property SalesOrderID As Integer? = Nothing

    ''' <summary>
    ''' The asset grid. It is built from the Grid_Columns type, so every shared column property must
    ''' be assigned before it is constructed.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid


    ''' <summary>
    ''' Builds every control in a fixed order. The configuration is stored first because the last
    ''' statement hands it to the tab strip. All grid columns are assigned before the drop-down
    ''' items and the grid that refer to them, and the tab is created before the strip that wraps
    ''' it. The configuration argument is passed on as received, without inspection.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title uses font size 14 in white, the same size as the "Filters" labels. The
        ' subtitle below drops to size 12 in yellow and gets no caption here.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Select Assets for Repatriation Transfer"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption joins the current user's display name and role with " - ", so a name "A" and
        ' role "B" give "A - B". It is read once at construction, so a later change to the current
        ' user does not show here. With AutoSize off, the TopRight alignment places the text
        ' inside the size the layout gives the label.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' Same caption, font and colour as the expanded label, but with vertical text, for display
        ' while the filter panel is collapsed.
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Panel buttons share a height of 29. The ampersands in "&Filter" and "C&lear" follow the
        ' WinForms access-key convention. The marked letters across this class (F, l, C, S, d, A)
        ' are all different, so keep them unique when editing any caption.
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)} 'Get your filterLabel detail here.... Yellow Colour is Yellow(255, 247, 91

        ' The two "Filters" labels and the validation label are fixed read-only at design level.
        ' The header labels and panel buttons get no design permission in this constructor.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' The string "Main" is used both as this tab's Name and as the second TabStrip argument at
        ' the end of the constructor; change both together.
        MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Main", .Caption = "Select Assets for Repatriation Transfer"}
        ' The transfer security group set here is also used by Save, Add All, the grid and every
        ' visible data column.
        MainTab.ControlPermissions.SecurityGroup = "Consignment Asset Transfers"

        ' Cancel gets an explicit Name but no security group, so unlike Save it is not bound to
        ' the transfer group.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save has no Name set here, unlike Cancel and the two navigation-style buttons;
        ' IsDataAction True groups it with Add All.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Asset Transfers"

        ' The caption ends in ">>" like the other navigation-style entries on this screen, such as
        ' the grid menu items and the order selector button. The "&d" marks the letter d inside
        ' "Order".
        EditSalesOrderButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Consignment Or&der >>", .Name = "EditSalesOrder", .Height = 29, .IsDataAction = False}
        EditSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Details"

        ' The only action button at height 23; its name differs from the property name, so code
        ' looking controls up by name must use "SalesOrderTransferLine_AddAll".
        Main_SalesOrderTransferLine_AddAllButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add All Assets for Transfer", .Name = "SalesOrderTransferLine_AddAll", .Height = 23, .IsDataAction = True}
        Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.SecurityGroup = "Consignment Asset Transfers"

        ' Owner client filter: required, a filter, and read-write at design level. It is one of
        ' only three filter inputs that are not design read-only; the other two are the
        ' repatriated-from client and the consignment-order selector.
        OwnerClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OwnerClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        ' Every filter caption uses IsFilterLabel and white text. Each label's design permission
        ' mirrors its input's, so an input and its caption share the same access.
        OwnerClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "New Consignment Client (Owner): *"}
        OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

        ' Second required, read-write client filter; its property name refers to the consignment
        ' client, while its caption refers to the repatriated-from client.
        ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repatriated From Client: *"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

        ' Location is required yet read-only at design level, as are asset status and asset type.
        ' In this class IsRequired and the permission type are set independently, so one does not
        ' imply the other.
        LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location: *"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Optional text filter; design read-only by default, with an app-instance override just
        ' below.
        HandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        ' Compares the application instance held by the shared helper with the Consignment enum
        ' value. Only on a match does the handling-unit box get a read-write app-instance
        ' permission on top of its read-only design permission. In any other instance that
        ' permission is left unset here, and its label never gets the override.
        If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.Consignment Then
            HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        End If
        HandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}
        HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Same required, read-only pattern as location; its control name keeps the Filter prefix
        ' used by the matching hidden grid column.
        FilterAssetStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FilterAssetStatusIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        FilterAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        FilterAssetStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status: *"}
        FilterAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Last of the required combo filters; the caption's asterisk and IsRequired agree.
        AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type: *"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Optional manufacturer filter, paired with the hidden ManufacturerID and visible
        ' ManufacturerName grid columns.
        ManufacturerIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
        ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        ManufacturerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
        ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Optional service-contract filter; the grid shows the contract through the visible
        ' CurrentServiceContractName column.
        CurrentServiceContractIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrentServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
        CurrentServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        CurrentServiceContractIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
        CurrentServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Optional critical failure category filter; its visible counterpart in the grid is
        ' CriticalFailureCategoryName.
        CriticalFailureCategoryIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CriticalFailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        CriticalFailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        CriticalFailureCategoryIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Critical Failure Category:"}
        CriticalFailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' The selector text box and its label are read-write. The ">>" button beside them gets no
        ' name, height or permission here, so it keeps the button's own defaults.
        CurrentSalesOrderIDFilterSelector = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CurrentSalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        CurrentSalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        CurrentSalesOrderIDFilterSelector_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
        CurrentSalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        CurrentSalesOrderIDFilterSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>"}

        ' Serial-number and stock-cage text filters follow the optional, read-only pattern of the
        ' combo filters.
        AssetSerialNoFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
        AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        AssetSerialNoFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
        AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        StockCageStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockCageStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        StockCageStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref:"}
        StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' The check box is created as a filter, but no checked state is set here, so it starts at
        ' the control's default.
        IsNotPendingTransferFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsNotPendingTransferFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotPendingTransferFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        IsNotPendingTransferFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exclude Pending Transfers?:"}
        IsNotPendingTransferFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' Six bookkeeping columns with literal names, COLUMN_ISVALID through COLUMN_ERRORTEXT, all
        ' hidden Text columns without captions. Only the error button column differs: it is pinned
        ' left and has 21 in the fourth argument.
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden ID and flag columns. Their names come from the Fields constants of the
        ' repatriation-transfer list silo, so each matches a field of that data source. They are
        ' typed Number, except the two transfer flags, which are Boolean, and the stock cage name,
        ' which is Text.
        Grid_Columns.AssetID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CriticalFailureCategoryID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CRITICALFAILURECATEGORYID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrentSalesOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CURRENTSALESORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrentServiceContractID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CURRENTSERVICECONTRACTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterAssetStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.FILTERASSETSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsNotPendingTransfer later becomes the RuleColumn of IsSelected, and IsPendingTransfer
        ' is passed to the third grid menu item. Because these are Shared properties read at those
        ' points, both must be assigned before those lines run, or Nothing would be passed.
        Grid_Columns.IsNotPendingTransfer = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ISNOTPENDINGTRANSFER, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsPendingTransfer = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ISPENDINGTRANSFER, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.MANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OwnerClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.OWNERCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PendingTransferSalesOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.PENDINGTRANSFERSALESORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' SalesOrderLineID uses the same field constant that is passed to the Grid constructor
        ' below.
        Grid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.STOCKCAGESTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Last hidden column; the visible columns follow in the same order as their properties in
        ' Grid_Columns.
        Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible columns. Each has a caption, read-write column permission and the transfer
        ' security group, and the text columns carry a number from 25 to 152 in the eleventh
        ' argument. Captions joined with ControlChars.CrLf break the header over two lines, so
        ' "Handling" and "Unit" sit on separate lines.
        Grid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HandlingUnitStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Handling" & ControlChars.CrLf & "Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 75, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLayerStockLocationFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Stock Cage" & ControlChars.CrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 152, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns have 5 in the fourth argument and no caption. Their names, suffixes
        ' included, must match the properties of the same name in Grid_Columns.
        Grid_Columns.PostSeparator118409 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator118409", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrentServiceContractName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CURRENTSERVICECONTRACTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Service" & ControlChars.CrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator118389 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator118389", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Its caption differs from the field name: the column labelled "Check In Status" shows the
        ' asset match type name.
        Grid_Columns.AssetMatchTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETMATCHTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Check In Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 40, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Number columns put 60 in the fourth argument instead of the eleventh and add two format
        ' strings. "################0" shows digits with no grouping or decimals and at least one
        ' digit, so 12345 displays as "12345" and 0 as "0". "d0" is the standard integer format
        ' with no padding.
        Grid_Columns.PendingTransferSalesOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.PENDINGTRANSFERSALESORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Pending Transfer" & ControlChars.CrLf & "Consignment Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.AssetStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CriticalFailureCategoryName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CRITICALFAILURECATEGORYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Critical" & ControlChars.CrLf & "Failure Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator118388 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator118388", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption makes the direction explicit: this column shows the client the asset is
        ' repatriated from, while OwnerClientName, further along, shows the owner.
        Grid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Repatriated From" & ControlChars.CrLf & "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same formats and fourth-argument 60 as the pending-transfer order number; these two are
        ' the only Number columns shown on screen.
        Grid_Columns.SalesOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Consignment" & ControlChars.CrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.PostSeparator118396 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator118396", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OwnerClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.OWNERCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.MANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Badge and Label client names are both plain 50-unit text columns in the transfer
        ' security group.
        Grid_Columns.BadgeClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.BADGECLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LabelClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.LABELCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator is pinned right, so it stays next to the right-pinned "Selected?" and
        ' "View Related >>" columns when the grid scrolls sideways.
        Grid_Columns.PreSeparator118385 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator118385", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Selection check box: Boolean, pinned right, centred, with 60 in the fourth argument.
        ' Like the drop-down column, and unlike the other visible columns, it is read-only at
        ' column level. Its RuleColumn is assigned after the menu is built.
        Grid_Columns.IsSelected = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.ISSELECTED, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, "Selected?", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Menu for the "View Related >>" column. It is filled before that column is created
        ' because the list is passed to the column's constructor.
        Dim DropDownButtonMenuItems As New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem)
        ' Three entries, each naming "GridDropdownButton" as its column. Asset details uses the
        ' Assets group and is the only entry with True in the sixth argument; both order entries
        ' use the order-details group.
        DropDownButtonMenuItems.Add(New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing))
        DropDownButtonMenuItems.Add(New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Original Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing))
        ' The only entry given a column in its last argument: the IsPendingTransfer flag, assigned
        ' earlier in this constructor.
        DropDownButtonMenuItems.Add(New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSALESORDER_TRANSFERBUTTON", "Pending Transfer Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsPendingTransfer))
        ' Image column hosting the drop-down menu. It is pinned right with 100 in the fourth
        ' argument, read-only, and under the "Universal Full Access" group rather than the
        ' transfer group. Its name string must equal the "GridDropdownButton" named in each menu
        ' entry.
        Grid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.Image, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, DropDownButtonMenuItems, Nothing, Nothing, Nothing)


        'Map child columns to parent columns for PostBack Processing via RuleColumn Property
        Grid_Columns.IsSelected.RuleColumn = Grid_Columns.IsNotPendingTransfer

        ' The grid receives the column structure's type, not column values, along with the
        ' sales-order-line ID field name used by the hidden SalesOrderLineID column. It is created
        ' after every shared column property is set, with read-only grid-level permission and the
        ' transfer security group.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, True, False, False, False, "Consignment Asset Transfers", False, Nothing, Nothing, Nothing, False, False)

        ' The strip wraps a one-element list built from an array literal that holds MainTab, so
        ' adding a tab means extending that array and creating the tab before this line.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab}), "Main")
        ' Called last, once the strip and its tab exist; this is the only use of the stored
        ' configuration.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Column definitions live in Shared properties of a Friend structure, so there is one set per
    ''' process, not one per Fields instance. Each Fields constructor reassigns them all, and a
    ''' second instance replaces the column objects a first one saw. Adding a column means adding a
    ''' property here and an assignment before the Grid line.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Bookkeeping columns, assigned first in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Hidden ID, flag and stock-cage columns, in the order they are assigned.
        ''' </summary>
        Public Shared Property AssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CriticalFailureCategoryID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CurrentSalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CurrentServiceContractID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FilterAssetStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotPendingTransfer As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPendingTransfer As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OwnerClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PendingTransferSalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockCageStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Visible columns and separators, in the same order the constructor creates them.
        ''' </summary>
        Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockLayerStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator118409 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CurrentServiceContractName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator118389 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetMatchTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PendingTransferSalesOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CriticalFailureCategoryName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator118388 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator118396 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property BadgeClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LabelClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Right-pinned group: separator, selection check box and drop-down menu column.
        ''' </summary>
        Public Shared Property PreSeparator118385 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsSelected As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

End Class
End Namespace
