' Builds every control of a screen listing assets on a conveyor in one constructor: header labels,
' a collapsible filter panel, a tab strip with one tab, an action button, four filter inputs and a
' read-only grid. Each control is a public property of this IFields implementation. The class only
' sets captions, fonts, sizes, names and permissions; nothing here places controls or attaches
' event handlers. Grid columns are shared properties of the nested Grid_Columns structure, and the
' grid receives that structure's type rather than a list, so every column is assigned before the
' grid is built. The tab strip is created last, after its only tab exists, and then given the
' configuration stored at the start.
#Region " Imports "

Imports RalnoRo
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base

#End Region

Namespace SalesOrderLine_Conveyor.List

    ''' <summary>
    ''' Holds only state that the constructor fills in. Every control property is set by the end of
    ''' New, except HeaderPanelSubTitleLabel's caption, which is styled but left without text.
    ''' </summary>
    Public Class Fields : Implements WinForms.Interfaces.IFields

#Region " Members "
        ''' <summary>
        ''' Stored first in the constructor because the last step, Tabs.UseCustomKeyHandlers, reads
        ''' it. Keep that assignment above the tab strip code if the constructor is reordered.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton() As Button
        Public Property FilterPanelExpandButton() As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable, so the Nothing default stays distinct from a real screen number until the
        ''' constructor assigns one.
        ''' </summary>
        Public Property AppScreenID() As Integer? = Nothing
        ''' <summary>
        ''' Built from a list that holds only GridTab, so the strip has a single tab.
        ''' </summary>
        Public Property Tabs() As TabStrip
        Public Property GridTab() As Tab
        ''' <summary>
        ''' The only action button the screen defines. It is flagged as a data action and sits in
        ''' its own security group, unlike the filter buttons.
        ''' </summary>
        Public Property SalesOrderLine_ClearConveyorButton As Button
        ''' <summary>
        ''' The three combo boxes filter on the same IDs that the grid carries as hidden columns:
        ''' AssetTypeID, AssetModelID and ManufacturerID.
        ''' </summary>
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label
        Public Property ManufacturerIDFilterComboBox As ComboBox
        Public Property ManufacturerIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Free-text filter paired with the visible AssetSerialNo column. It uses NonMaskedTextBox,
        ''' so no input mask is applied.
        ''' </summary>
        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label
        Public Property Grid As Grid

        ''' <summary>
        ''' Used only as a holder of shared column definitions. The grid is given
        ''' GetType(Grid_Columns) and never an instance. The properties are Shared, so each new
        ''' Fields replaces all of them, and every instance sees the columns of the most recent
        ''' construction. Declaration order here matches the order of assignment in the constructor.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ entries are bookkeeping columns with fixed string names. All of them
            ''' are created with Hidden permission, so none is shown as data.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' These six ID columns are created as HiddenField with Hidden permission. Their values
            ''' travel with each row without being displayed.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ManufacturerID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property DeliveryPalletStockLocationName As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            ''' <summary>
            ''' Separator entries carry no data field; each is named by its own string. This one is
            ''' pinned left with the two columns before it, so it closes the pinned block.
            ''' </summary>
            Public Shared Property PostSeparator122239 As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PreSeparator122245 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property CompositeDeliveryDate As GridColumn
            Public Shared Property PostSeparator122256 As GridColumn
            Public Shared Property CompositeOwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property ConveyorStockLocationName As GridColumn
            Public Shared Property CheckedInDateTime As GridColumn
            ''' <summary>
            ''' The two button columns are pinned right and use the "Assets" security group instead
            ''' of the group shared by the data columns.
            ''' </summary>
            Public Shared Property EditAssetButton As GridColumn
            Public Shared Property EditSalesOrderLine_WorkReqButton As GridColumn

        End Structure

#End Region

        ''' <summary>
        ''' Runs top to bottom with no branching. The one ordering rule that matters is that _cfg,
        ''' GridTab and all Grid_Columns entries are set before the grid and tab strip that depend
        ''' on them.
        ''' </summary>
        Public Sub New(coConfiguration As Configuration)

#Region " Screen "

            ' Set before anything else so the screen number is available as soon as the object
            ' exists.
            AppScreenID = 5489 'Conveyor Assets Grid
            _cfg = coConfiguration

#End Region

#Region " Titles "

            ' The title caption is fixed here. The subtitle below gets only a font and a colour,
            ' so its text must be supplied elsewhere if it is to show.
            Me.HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Conveyor Assets"}

            Me.HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

            ' The caption is composed once, at construction, from the current user's display name
            ' and role joined by " - ". A later change of user or role is not reflected unless the
            ' caption is set again. AutoSize is off so the label keeps a fixed box in which the
            ' top-right alignment applies.
            Me.HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight}

#End Region

#Region " Triggers "

            ' Two labels share the text "Filters": one is shown horizontally for the expanded
            ' panel, the other vertically for the collapsed strip. The "<<" and ">>" buttons below
            ' are the collapse and expand pair.
            Me.FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White}

            Me.FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical}

            Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}

            ' In the WinForms convention the ampersand marks the access-key letter, so these
            ' captions give F for Filter and L for Clear. "Empty Co&nveyor" below uses N, which
            ' avoids a clash with these two.
            Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            ' Starts with an empty caption so nothing shows until validation text is assigned. The
            ' three-argument Color.FromArgb takes red 255, green 247 and blue 91, giving an opaque
            ' yellow that stands out on the white-text panel.
            Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The filter labels, validation label and filter inputs all get FullControl as their
            ' design permission, while the tab, button and grid use named security groups instead.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullControl
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullControl

            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullControl

#End Region


#Region " Tabs "

            ' The Name "Grid" must stay equal to the default tab name passed to the TabStrip
            ' constructor at the end of New. Renaming one without the other leaves the strip
            ' pointing at a tab it does not contain.
            Me.GridTab = New WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Conveyor Assets"}
            ' This string is repeated verbatim on the grid and on every visible data column, so a
            ' rename has to change all of them together.
            Me.GridTab.ControlPermissions.SecurityGroup = "Checked In On Conveyor"

#End Region

#Region " Buttons "
            ' Named "SalesOrderLine_ClearConveyor" and flagged IsDataAction, which sets it apart
            ' from the filter and panel buttons. Its height of 29 matches those buttons.
            Me.SalesOrderLine_ClearConveyorButton = New Button() With {.Caption = "Empty Co&nveyor", .Name = "SalesOrderLine_ClearConveyor", .Height = 29, .IsDataAction = True}

            ' Uses a group separate from the tab's "Checked In On Conveyor", so access to this
            ' button can be granted apart from access to the list.
            Me.SalesOrderLine_ClearConveyorButton.ControlPermissions.SecurityGroup = "Clear Conveyor"

#End Region

#Region " Dropdown Lists "
            ' Each filter input is flagged IsFilter, and each label IsFilterLabel. The Name of
            ' each combo box repeats its property name, and each input has height 23 against 29
            ' for the buttons.
            Me.AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}

            Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            ' Each filter label is created right after its control and given the same FullControl
            ' design permission, so the two are always configured as a pair.
            Me.AssetTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Me.AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}

            Me.AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Me.AssetModelIDFilterComboBox_Label = New WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            Me.AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Me.ManufacturerIDFilterComboBox = New ComboBox() With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}

            Me.ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Me.ManufacturerIDFilterComboBox_Label = New WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
            Me.ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl

#End Region

#Region " Non-dropdown Controls "
            ' Follows the same pattern as the combo boxes: filter flag, Name equal to the property
            ' name, height 23, and a white label flagged as a filter label.
            Me.AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            Me.AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Me.AssetSerialNoFilterTextBox_Label = New WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            Me.AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl

#End Region

#Region " Grid "

            ' All GridColumn calls pass 25 positional arguments in the same order. The first is
            ' the column name, the second its type, and the third the header caption.
            ' PinnedColumnPosition is the Telerik pinning enum. Most trailing arguments are
            ' Nothing, so compare with a neighbouring line when changing one.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, this one is pinned left and gets the number 21
            ' in the fourth argument, though it is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxField, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the COLUMN_ entries, the data columns take their names from the field
            ' constants of SalesOrderLine_ConveyorList, so they track that list's field names
            ' rather than literal strings.
            Grid_Columns.AssetID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETMODELID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETTYPEID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.MANUFACTURERID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.SALESORDERLINEID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.TRAFFICLIGHTID, ColumnType.HiddenField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines, "Delivery" over "Pallet". This column and
            ' AssetSerialNo are pinned left and stay visible while the rest of the grid scrolls.
            Grid_Columns.DeliveryPalletStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, ColumnType.TextBoxField, "Delivery" & vbCrLf & "Pallet", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETSERIALNO, ColumnType.TextBoxField, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separators are ColumnType.Separator with no caption and 5 in the fourth argument.
            ' They are ReadOnly and have no security group string.
            Grid_Columns.PostSeparator122239 = New GridColumn("PostSeparator122239", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Every visible data column from here on is ReadOnly and names "Checked In On
            ' Conveyor" in the fourteenth argument, the same string as the tab's security group.
            Grid_Columns.ServiceContractName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.SERVICECONTRACTNAME, ColumnType.TextBoxField, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetMatchTypeName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETMATCHTYPENAME, ColumnType.TextBoxField, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETSTATUSNAME, ColumnType.TextBoxField, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreSeparator122245 = New GridColumn("PreSeparator122245", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextBoxField, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two date columns differ from the text columns: they fill the fourth argument (90
            ' here, 140 below) in place of the eleventh, centre their content, and pass .NET
            ' custom format strings. "dd MMM yyyy" gives a two-digit day, an abbreviated month
            ' name and a four-digit year.
            Grid_Columns.CompositeDeliveryDate = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.COMPOSITEDELIVERYDATE, ColumnType.TextBoxField, "Arrival Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.PostSeparator122256 = New GridColumn("PostSeparator122256", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption "Owner (or Suggested)" is split over two lines by vbCrLf.
            Grid_Columns.CompositeOwnerClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.TextBoxField, "Owner" & vbCrLf & "(or Suggested)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETTYPENAME, ColumnType.TextBoxField, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.ASSETMODELNAME, ColumnType.TextBoxField, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ModelGroupName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.MODELGROUPNAME, ColumnType.TextBoxField, "Model" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.MANUFACTURERNAME, ColumnType.TextBoxField, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.BADGECLIENTNAME, ColumnType.TextBoxField, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.LABELCLIENTNAME, ColumnType.TextBoxField, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConveyorStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.CONVEYORSTOCKLOCATIONNAME, ColumnType.TextBoxField, "Conveyor", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Extends the date format with "HH:mm", a 24-hour clock with minutes, so check-in
            ' times in the afternoon show as 13:00 onward rather than with AM/PM.
            Grid_Columns.CheckedInDateTime = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.CHECKEDINDATETIME, ColumnType.TextBoxField, "Checked In" & vbCrLf & "Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Checked In On Conveyor", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' The button columns are the only FullControl columns and are pinned right. Their
            ' names are literal strings, not list field constants, since they carry no data.
            Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.ButtonField, "Asset >>", 68, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column whose first Boolean argument is True; every other GridColumn
            ' here passes False in that place.
            Grid_Columns.EditSalesOrderLine_WorkReqButton = New GridColumn("GRID_EDITSALESORDERLINE_WORKREQBUTTON", ColumnType.ButtonField, "Record Work and Move >>", 167, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.FullControl, True, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives the Grid_Columns type and the SALESORDERLINEID field, the same field as the
            ' hidden SalesOrderLineID column. All shared column properties are assigned above this
            ' line, so whatever the grid reads from that type at construction is already set.
            ' Moving this call above the column assignments would expose unset (Nothing) columns.
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList.Fields.SALESORDERLINEID, PermissionType.FullControl, False, False, True, False, False, False, "Checked In On Conveyor", False, Nothing, Nothing, Nothing, False, False)


#End Region

            ' Must follow the creation of GridTab, since a Nothing tab would otherwise be placed
            ' in the list. The "Grid" argument matches GridTab.Name.
            Me.Tabs = New TabStrip(New System.Collections.Generic.List(Of WinForms.Layout.Tabs.Tab) From {Me.GridTab}, "Grid")

            ' Depends on _cfg, which was assigned at the top of the constructor. This is the last
            ' step, so the strip is complete before key handling is attached.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class

End Namespace
