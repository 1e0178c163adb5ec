' Builds every control and grid column definition for the asset destruction list screen and
' exposes them through the IFields properties. The constructor works in a fixed order: header
' labels, filter panel labels and buttons, the grid tab and its data-action button, the required
' stock cage filter, then the shared Grid_Columns definitions, then the Grid and finally the
' TabStrip. The Grid receives only GetType(Grid_Columns), so every column it can use must already
' sit in those shared properties when it is built. Because Grid_Columns holds only Shared
' properties, each new Fields instance overwrites the column definitions of any earlier one.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports System.Drawing
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Consts
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports TelerikGridView = Telerik.WinControls.UI.GridView

Namespace SalesOrderLine_Destruction.List
    ''' <summary>
    ''' Holds the controls for one destruction list screen; apart from the shared Grid_Columns,
    ''' every control is an instance property filled once by the constructor.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept from the constructor argument; in this class it is used only at the end, to switch
        ''' on the tab strip's keyboard handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order matters: Grid_Columns.IsDestroyed is passed into a menu item, the dropdown column
        ''' takes those items, the Grid takes the column type, and the TabStrip takes GridTab.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' AppScreenID is declared nullable, but this constructor always gives it this fixed
            ' value before any control is created.
            Me.AppScreenID = 4111

            _cfg = configuration

            '''''''''''
            'Define all Fields within my Form dependent on my Configuration Object
            '''''''''
            Me.HeaderPanelTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                .Caption = "Asset Destruction"
                }

            ' Unlike the title label, no Caption is set here, so the subtitle starts with no text.
            Me.HeaderPanelSubTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                    }

            ' The caption is read from WFSV.CurrentUser once, at construction, as "DisplayName -
            ' UserRole". The label is not refreshed later. With AutoSize off and TopRight
            ' alignment, the text stays right-aligned inside whatever width the layout gives it.
            Me.HeaderPanelUserInfoLabel = New Label() With {
                    .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25F, False, False),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                    }

            ' The expanded and collapsed filter labels share the caption "Filters". They differ
            ' only in orientation, so both panel states show the same heading.
            Me.FilterPanelExpandedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White
                }

            ' The vertical orientation lets the heading fit the narrow strip left when the filter
            ' panel is collapsed.
            Me.FilterPanelCollapsedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .TextOrientation = System.Windows.Forms.Orientation.Vertical
                }

            ' The collapse and expand buttons form a pair with arrow captions. Like every button
            ' in this class, they use a height of 29.
            Me.FilterPanelCollapseButton = New Button() With {
                    .Caption = "<<",
                    .Height = 29
                }

            ' Counterpart of the collapse button; the two captions point in opposite directions.
            Me.FilterPanelExpandButton = New Button() With {
                    .Caption = ">>",
                    .Height = 29
                }

            ' The ampersand in the caption marks the access-key letter: F for Filter here, L for
            ' Clear below and D for Destroy Asset.
            Me.FilterPanelFilterButton = New Button() With {
                    .Caption = "&Filter",
                    .Height = 29
                }

            ' "C&lear" puts the access key on L rather than C.
            Me.FilterPanelClearButton = New Button() With {
                    .Caption = "C&lear",
                    .Height = 29
                }

            ' Starts with an empty caption and has no text until something sets it. Its style is
            ' bold 8pt pale yellow (ARGB 255, 247, 91), which sets it apart from the white labels
            ' around it.
            Me.Filter_ValidationLabel = New Label() With {
                    .Caption = "",
                    .Font = StyleHelper.GetFont(8, True, False),
                    .ForeColor = Color.FromArgb(255, 247, 91)
                }

            ' set properies not currently available via fluent interface
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
            ' In this constructor, this design permission is set only on the three filter-panel
            ' labels and, further down, on the stock cage filter textbox and its label. The header
            ' labels and the filter buttons are left untouched.
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

            ' The Name "Grid" is the same string passed as the second TabStrip argument at the end
            ' of the constructor; keep the two in step.
            Me.GridTab = New Tab() With {
                    .Name = "Grid",
                .Caption = "Asset Destruction"
            }

            'Add document rights to tab
            Me.GridTab.ControlPermissions.SecurityGroup = "Destruction"

            ' IsDataAction is True only on this button among the controls built here. Its caption
            ' advertises F1, and keyboard handling is switched on through the TabStrip at the end
            ' of the constructor.
            Me.AddSalesOrderLine_DestructionButton = New Button() With {
                    .Caption = "&Destroy Asset (F1)",
                .Name = "AddSalesOrderLine_Destruction",
                   .Height = 29,
                   .IsDataAction = True
                }
            ' "Destruction" is the same security group string used on the grid tab, the visible
            ' grid columns, the undo menu item and the Grid itself. Changing it in one place
            ' breaks that consistency.
            Me.AddSalesOrderLine_DestructionButton.ControlPermissions.SecurityGroup = "Destruction"

            ' The stock cage reference is the only filter on this screen and is marked both
            ' IsRequired and IsFilter. Its label below carries the "*" that signals this to the
            ' user.
            Me.StockCageStockLocationNameFilterTextBox = New NonMaskedTextBox() With {
                    .Name = "StockCageStockLocationNameFilterTextBox",
                    .IsRequired = True,
                    .IsFilter = True,
                    .Height = 23
                }
            'set properies not currently available via fluent interface
            Me.StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

            ' IsFilterLabel pairs this label with the filter textbox above. The trailing asterisk
            ' in the caption matches the textbox's IsRequired setting.
            Me.StockCageStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref: *"}
            'set properies not currently available via fluent interface
            Me.StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

            '''''''''''''''''''
            'Here be Gridz
            ''''''''''''''''''''''

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The COLUMN_ housekeeping columns are text columns with no caption and NoAccess
            ' permission, so they carry row state without being user columns. They are built from
            ' literal names rather than data-layer field constants.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the one housekeeping column given a width (21) and pinned left, unlike its
            ' siblings.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns take their names from the data-layer Fields constants, so they bind
            ' to the same field names the list query uses. All of them are NoAccess.
            Grid_Columns.AssetID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ASSETID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.CONSIGNMENTCLIENTID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsDestroyed is a NoAccess checkbox column, so it is not shown as a user column. It
            ' is still passed to the undo destruction menu item below, so it must be assigned
            ' before that item is built.
            Grid_Columns.IsDestroyed = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ISDESTROYED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.SALESORDERID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.SALESORDERLINEID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden NoAccess column; it shares its base name with the filter textbox but is
            ' configured independently.
            Grid_Columns.StockCageStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.TRAFFICLIGHTID, ColumnType.ID, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the first column with a caption. Visible columns use
            ' PermissionType.SecurityGroup with the group "Destruction" as the fourth-from-last
            ' string argument. Serial No, the previous stock cage column and the first separator
            ' are the visible columns pinned left.
            Grid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.SecurityGroup, False, False, False, False, 25, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines, "Prev Stock Cage" and "Ref & Layer".
            Grid_Columns.StockLayerStockLocationFullName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Prev Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.Left, PermissionType.SecurityGroup, False, False, False, False, 152, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separators are 5 wide and have no caption. This one is pinned left so it closes the
            ' pinned block after the two left-pinned data columns.
            Grid_Columns.PostSeparator103995 = New GridColumn("PostSeparator103995", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceContractName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The field is WEIGHBRIDGETICKETNAME, but the header shows "Receipt" over "Ref No" on
            ' two lines.
            Grid_Columns.WeighbridgeTicketName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.WEIGHBRIDGETICKETNAME, ColumnType.Text, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 20, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This unpinned separator splits the contract, status and receipt group from the
            ' owner, type, model, manufacturer, badge and label group.
            Grid_Columns.PostSeparator105670 = New GridColumn("PostSeparator105670", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OwnerClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 25, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 50, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator sets the final "Destroyed By" column apart from the descriptive
            ' columns.
            Grid_Columns.PostSeparator104001 = New GridColumn("PostSeparator104001", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DestroyedText = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.DESTROYEDTEXT, ColumnType.Text, "Destroyed By", Nothing, PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 25, Nothing, Nothing, "Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Each menu item names "GridDropdownButton" as its fourth argument, which is the name
            ' of the dropdown column built below. That column must keep the same name for the
            ' items to match it.
            Dim EditAssetButton = New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITASSETBUTTON",
                                                                        "Asset Details >>",
                                                                        Nothing,
                                                                        "GridDropdownButton",
                                                                        "Assets",
                                                                        True, False, Nothing, Nothing, Nothing)
            ' The second and third arguments give this item's id and visible caption. Its fifth
            ' argument is "Consignment Order Details" rather than a security group string like
            ' "Destruction".
            Dim EditSalesOrderButton = New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON",
                                                                        "Consignment Order Details >>",
                                                                        Nothing,
                                                                        "GridDropdownButton",
                                                                        "Consignment Order Details",
                                                                        False, False, Nothing, Nothing, Nothing)
            ' Of the three items, only this one passes a column as its last argument:
            ' Grid_Columns.IsDestroyed, assigned earlier. If that assignment moved below this
            ' line, Nothing would be passed instead. The second boolean is True only here.
            Dim DestruberButton = New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_UNDODESTRUCTIONBUTTON",
                                                                        "Undo Destruction",
                                                                        Nothing,
                                                                        "GridDropdownButton",
                                                                        "Destruction",
                                                                        False, True, Nothing, Nothing, Grid_Columns.IsDestroyed)


            ' Pinned right at width 100 with UniversalFullAccess, so it stays visible while the
            ' other columns scroll. The list order (asset, consignment order, undo destruction) is
            ' the order the items are passed in.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.UniversalFullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New System.Collections.Generic.List(Of DropDownButtonMenuItem)({EditAssetButton, EditSalesOrderButton, DestruberButton}), Nothing, Nothing, Nothing)

            ' The Grid gets the column set only as a type, so it can reach only the shared
            ' Grid_Columns properties set above; it must be constructed after them. The third
            ' argument passes the SALESORDERLINEID field name, the same constant used for the
            ' hidden SalesOrderLineID column.
            Me.Grid = New Grid("Grid",
                       GetType(Grid_Columns),
                       GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.Fields.SALESORDERLINEID,
                       PermissionType.UniversalFullAccess,
                       False,
                       False,
                       True,
                       False,
                       False, False,
                       "Destruction", False,
                       Nothing, Nothing, Nothing, False, False)

            ' The strip holds only GridTab, and its second argument repeats that tab's Name.
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")

            'Enable default keyboard shortcut keys
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


#Region " Fields "

        ''''''''''''''
        'Define all Interface Fields here
        '''''''''''''
        Public Property HeaderPanelTitleLabel As Label
        ''' <summary>
        ''' Like the title label, this is assigned in the constructor, but it is left without a
        ''' caption.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' Its caption is a snapshot of the current user taken at construction.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable by declaration; this class always sets it to 4111 in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Assigned last in the constructor, after GridTab and Grid exist.
        ''' </summary>
        Public Property Tabs As TabStrip

        'Add Tabs
        Public Property GridTab As Tab
        'Add Control Panel Buttons
        Public Property AddSalesOrderLine_DestructionButton As Button

        'Add Filter Panel Controls
        Public Property StockCageStockLocationNameFilterTextBox As NonMaskedTextBox
        ''' <summary>
        ''' Paired with StockCageStockLocationNameFilterTextBox; both receive UniversalFullAccess
        ''' design permission in the constructor.
        ''' </summary>
        Public Property StockCageStockLocationNameFilterTextBox_Label As Label

        'Add Grid Panel Controls
        Public Property Grid As Grid

#End Region

        ''' <summary>
        ''' Every member is a Shared property, so the structure works as a named holder for the
        ''' column definitions rather than as instance data. Each Fields constructor replaces all
        ''' these values. The Grid is handed this type instead of any instances.
        ''' </summary>
        Friend Structure Grid_Columns

            ''''''''''
            'If required, insert any Grid Column Overrides here
            '''''''''''

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            ''' <summary>
            ''' This is the only COLUMN_ entry that is both sized and pinned.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            ''' <summary>
            ''' Read by the undo destruction menu item as well as defined as a hidden checkbox
            ''' column.
            ''' </summary>
            Public Shared Property IsDestroyed As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            ''' <summary>
            ''' Shares its field constant with the third argument given to the Grid constructor.
            ''' </summary>
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property StockCageStockLocationName As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property StockLayerStockLocationFullName As GridColumn
            ''' <summary>
            ''' The separator names include numeric suffixes and are used as they stand; each must
            ''' stay unique because it is the column name.
            ''' </summary>
            Public Shared Property PostSeparator103995 As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property WeighbridgeTicketName As GridColumn
            Public Shared Property PostSeparator105670 As GridColumn
            Public Shared Property OwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property PostSeparator104001 As GridColumn
            Public Shared Property DestroyedText As GridColumn
            ''' <summary>
            ''' Assigned after the three DropDownButtonMenuItem objects it holds, and last among the
            ''' columns.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

    End Class

End Namespace
