' Builds every control a conveyor check-in movements screen exposes through IFields in a single
' constructor: header labels, a collapsible filter panel, two filter check boxes, one tab holding
' a data-action button, and a grid. Column definitions are not kept per instance. They are written
' into shared properties of the nested Grid_Columns structure, and the grid is then created from
' that structure's type, so every column is assigned before the Grid line runs. The finished grid
' tab is wrapped in a TabStrip that takes the stored configuration for its key handling. All
' results are exposed as settable public properties.
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports GALROREN.Common.DAL.Main
Imports GALROREN.Common.Interfaces

Namespace Movement_CheckedIn.Details

    ''' <summary>
    ''' Holds the configuration passed at construction plus one public property per screen element.
    ''' Every such property except AppScreenID is assigned in the constructor, so none of them is
    ''' Nothing once construction finishes.
    ''' </summary>
    Public Class Fields : Implements IFields
        ''' <summary>
        ''' Kept only so the constructor can hand it to the tab strip's custom key handlers; no
        ''' other member reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order matters in two places: the shared Grid_Columns properties are filled before the
        ''' Grid is built from GetType(Grid_Columns), and the TabStrip is built last because it
        ''' wraps GridTab. Because those column properties are Shared, each new Fields overwrites
        ''' the definitions left by any earlier instance.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a fixed caption; the subtitle label gets a font and colour but
            ' starts without any caption.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0!), .ForeColor = Color.White, .Caption = "Conveyor CI Movements"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0!), .ForeColor = Color.Yellow}
            ' The user caption is composed once, from the current user's display name and role
            ' joined by " - ". It does not follow any later change of user: for display name X and
            ' role Y it reads "X - Y" for the life of this label. AutoSize is off, so the
            ' top-right alignment applies within whatever bounds the label is given.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!), .ForeColor = Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0!), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0!), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption and a small bold font; it is the only filter-panel
            ' label created without visible text.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0!, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' These three labels, like the two filter check boxes and their labels further down,
            ' are tied to the design permission type rather than to a named security group.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission

            ' The tab's Name "Grid" is the same string later passed as the Grid's first argument
            ' and as the TabStrip's second argument, so the three should change together. Its
            ' security group is the one most data columns below also name.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Conveyor CI Movements"}
            GridTab.ControlPermissions.SecurityGroup = "Conveyor Movements"
            ' The button's Name drops the "Button" suffix its property carries. It sits in the
            ' "Assets" security group rather than the tab's "Conveyor Movements" group.
            AddSalesOrderLine_WorkReqButton = New Button() With {.Caption = "Record Work &and Move from Conveyor (F1)", .Name = "AddSalesOrderLine_WorkReq", .Height = 29, .IsDataAction = True}
            AddSalesOrderLine_WorkReqButton.ControlPermissions.SecurityGroup = "Assets"

            'Filter Fields
            IsRecentFilterCheckBox = New CheckBox() With {.Name = "IsRecentFilterCheckBox", .IsFilter = True, .Height = 23}
            IsRecentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission
            IsRecentFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show Last 10 Assets Only?:"}
            IsRecentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission

            ' Built the same way as the recent-assets pair above: IsFilter on the box,
            ' IsFilterLabel on the white caption label, design permission on both. The grid below
            ' holds an uncaptioned Boolean column named after each pair, IsCurrentUser and
            ' IsRecent.
            IsCurrentUserFilterCheckBox = New CheckBox() With {.Name = "IsCurrentUserFilterCheckBox", .IsFilter = True, .Height = 23}
            IsCurrentUserFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission
            IsCurrentUserFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show My Assets Only?:"}
            IsCurrentUserFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DesignPermission

            ' The six COLUMN_ columns share one shape: text type, no caption, permission
            ' NotRequired, no security group. Only COLUMN_ERRORBUTTON departs from it, with 21 in
            ' the fourth argument instead of Nothing and left pinning.
            Grid_Columns.COLUMN_ISVALID = New GridColumn(
                "COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_HASCHANGED = New GridColumn(
                "COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED = New GridColumn(
                "COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(
                "COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(
                "COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(
                "COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From here the column names come from Movement_CheckInMovedFromConveyorList.Fields
            ' constants rather than literals, so they stay tied to that list's field names. The
            ' six ID and flag columns up to StockCageStockLocationID keep the uncaptioned
            ' NotRequired shape, typed Integer or Boolean.
            Grid_Columns.AssetID = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsCurrentUser = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ISCURRENTUSER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsRecent = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ISRECENT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This field constant is also the one handed to the Grid constructor below.
            Grid_Columns.MovementID = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.MOVEMENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.SalesOrderID = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.SALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.StockCageStockLocationID = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotRequired,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The captioned data columns from here on all use PermissionType.DataAccess with the
            ' "Conveyor Movements" group. The vbCrLf splits a header over two lines, here "From
            ' Stock" above "Location". The three left-pinned data columns are assigned first.
            Grid_Columns.FromStockLocationName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.FROMSTOCKLOCATIONNAME, ColumnType.Text, "From Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.Left, PermissionType.DataAccess,
                False, False, False, False, 75, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ToStockLocationFullName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.TOSTOCKLOCATIONFULLNAME, ColumnType.Text, "To Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.Left, PermissionType.DataAccess,
                False, False, False, False, 154, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetSerialNo = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.DataAccess,
                False, False, False, False, 25, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' NameOf keeps the separator's column name equal to its property name even if the
            ' property is renamed. In assignment order this is the last left-pinned column,
            ' following Serial No.
            Grid_Columns.PostSeparator122146 = New GridColumn(
                NameOf(Grid_Columns.PostSeparator122146), ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.DataAccess,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ConsignmentClientName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 50, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The "(or Suggested)" caption is only header text. The values shown come from the
            ' list's COMPOSITEOWNERCLIENTNAME field, not from anything decided here.
            Grid_Columns.CompositeOwnerClientName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 50, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetTypeName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 25, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetModelName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 50, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ModelGroupName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 50, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceContractName = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 50, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Unlike the post separator, this one is not pinned; it falls between
            ' ServiceContractName and AddedByUserIntials.
            Grid_Columns.PreSeparator134602 = New GridColumn(
                NameOf(Grid_Columns.PreSeparator134602), ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AddedByUserIntials = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ADDEDBYUSERINTIALS, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, 4, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This is the only column with centred alignment and with format strings. Both strings
            ' are "dd MMM yyyy HH:mm" (two-digit day, abbreviated month name, four-digit year,
            ' 24-hour hours and minutes), even though the column type is Text. It also passes 140
            ' in the fourth argument, where the other data columns pass Nothing.
            Grid_Columns.AddedDateTime = New GridColumn(
                Movement_CheckInMovedFromConveyorList.Fields.ADDEDDATETIME, ColumnType.Text, "Added Date/Time", 140, PinnedColumnPosition.None, PermissionType.DataAccess,
                False, False, False, False, Nothing, Nothing, Nothing, "Conveyor Movements", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

            ' The right-pinned button column carries three menu items. Each names this column as
            ' its owner through NameOf and has its own security group: "Assets", "Consignment
            ' Order Details" or "Stock Cages". The column itself uses design permission and the
            ' "Universal Full Access" group. Item keys such as GRID_EDITASSETBUTTON are plain
            ' literals, unlike the NameOf owner reference beside them, so the compiler does not
            ' check them.
            Grid_Columns.GridDropdownButton = New GridColumn(
                NameOf(Grid_Columns.GridDropdownButton), ColumnType.Button, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.DesignPermission,
                False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
                New List(Of DropDownButtonMenuItem) From {
                    New DropDownButtonMenuItem("GRID_EDITASSETBUTTON",
                                               "Asset Details >>",
                                               Nothing,
                                               NameOf(Grid_Columns.GridDropdownButton),
                                               "Assets",
                                               False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                    New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON",
                                               "Consignment Order >>",
                                               Nothing,
                                               NameOf(Grid_Columns.GridDropdownButton),
                                               "Consignment Order Details",
                                               False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                    New DropDownButtonMenuItem("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON",
                                               "To Stock Cage >>",
                                               Nothing,
                                               NameOf(Grid_Columns.GridDropdownButton),
                                               "Stock Cages",
                                               False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)},
                Nothing, Nothing, Nothing)

            ' Created only after every Grid_Columns property has been assigned, so none is still
            ' Nothing when the structure's type is passed in. It also gets the list's MOVEMENTID
            ' field name, the design permission type and the same "Conveyor Movements" group as
            ' the tab.
            Grid = New Grid("Grid", GetType(Grid_Columns), Movement_CheckInMovedFromConveyorList.Fields.MOVEMENTID,
                            PermissionType.DesignPermission, False, False, False, False, False, False, "Conveyor Movements",
                            False, Nothing, Nothing, Nothing, False, False)

            ' GridTab is the only tab in the strip; the second argument repeats its Name "Grid".
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This is the sole use of the stored configuration. It needs the strip to exist, so it
            ' runs at the very end of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' All of these are settable after construction. Assigning a new control replaces only the
        ''' reference held here.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' The only property given an initializer instead of a constructor assignment. Being
        ''' nullable, it can be set to Nothing by a caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5484
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddSalesOrderLine_WorkReqButton As Button

        Public Property IsRecentFilterCheckBox As CheckBox
        Public Property IsRecentFilterCheckBox_Label As Label
        Public Property IsCurrentUserFilterCheckBox As CheckBox
        Public Property IsCurrentUserFilterCheckBox_Label As Label
        Public Property Grid As Grid

        ''' <summary>
        ''' Never instantiated in this file. It serves as a type whose shared GridColumn properties
        ''' the constructor fills and whose Type object is passed to the Grid. Friend access limits
        ''' it to this assembly. Because its members are Shared, one set of values serves all Fields
        ''' instances, and the most recent construction wins.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Declaration order here matches the order in which the constructor assigns the
            ''' columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetID As GridColumn
            Public Shared Property IsCurrentUser As GridColumn
            Public Shared Property IsRecent As GridColumn
            Public Shared Property MovementID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property StockCageStockLocationID As GridColumn
            Public Shared Property FromStockLocationName As GridColumn
            Public Shared Property ToStockLocationFullName As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property PostSeparator122146 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property CompositeOwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property PreSeparator134602 As GridColumn
            ''' <summary>
            ''' Spelt this way in both the property and the list field constant ADDEDBYUSERINTIALS
            ''' it mirrors.
            ''' </summary>
            Public Shared Property AddedByUserIntials As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

    End Class

End Namespace
