' Builds, in one constructor, every control a stock-cage picking list screen needs: header labels,
' a collapsible filter panel with its buttons, five filter inputs with their labels, an export
' button, a one-tab strip and a two-level grid. The constructor runs top to bottom and calls no
' other method here, so order matters. The configuration is stored before the tab strip uses it,
' and every column is placed in the shared Grid_Columns structure before the Grid is built from
' that structure's type. Parent-level columns take their field names from the stock-cage list,
' child-level columns from the dispatch order stock location list. Because the column holders are
' Shared, each new instance replaces the column objects for all instances.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CountControls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Ext = RalnoRo.WinForms.Extensions
Imports LocRstrs = GALROREN.Main.Screens.My.Resources.Localization
Imports Rstrs = RalnoRo.My.Resources.Localization
Imports Exceptions = RalnoRo.WinForms.Exceptions
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Imports GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_List
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos

Namespace DispatchOrderStockLocation_StockCageFull.List

    ''' <summary>
    ''' Only creates and exposes controls as public properties; nothing in this class handles events
    ''' or loads data, so all behaviour lives in whatever consumes the IFields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept for the tab strip's key handlers at the end of the constructor; it must be assigned
        ''' before that call, which is why it is set near the top.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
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
        ''' Nullable in type, but this constructor always gives it the same fixed value, so no
        ''' instance made through it holds Nothing here.
        ''' </summary>
        Public Property AppScreenID As Integer?

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property ExportToExcelButton As Button
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property DispatchOrderPriorityIDFilterComboBox As ComboBox
        Public Property DispatchOrderPriorityIDFilterComboBox_Label As Label
        Public Property StockLocationStockLocationIDFilterComboBox As ComboBox
        Public Property StockLocationStockLocationIDFilterComboBox_Label As Label
        Public Property HandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox
        Public Property HandlingUnitStockLocationNameFilterTextBox_Label As Label
        Public Property StockCageStockLocationNameFilterTextBox As NonMaskedTextBox
        Public Property StockCageStockLocationNameFilterTextBox_Label As Label

        Public Sub New(configuration As Configuration)

            ' Set as a literal rather than read from the configuration, so every instance reports
            ' the same value.
            AppScreenID = 5730

            _cfg = configuration
            ' The title caption is the same literal as the grid tab caption further down; change
            ' both together if the header and the tab are to keep matching.
            HeaderPanelTitleLabel = New Label() With {
    .Font = StyleHelper.GetFont(14, False, False),
    .ForeColor = Color.White,
    .Caption = "Stock Cages for Picking"
}
            ' Only font and colour are set here; this constructor never assigns the subtitle a
            ' caption.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is joined once, at construction, from the current user's display name
            ' and role, so a later change of user is not shown unless a new instance is built;
            ' WFSV.CurrentUser must already be set when this constructor runs, or reading its
            ' members fails.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            ' Differs from the expanded filter label only in its vertical text orientation; the
            ' pair stands for the filter panel's two states, so a change of caption or font should
            ' be made to both.
            FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' All five buttons built in this constructor use height 29; keep a new button at the
            ' same height so it matches the others.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' The ampersand in each caption follows the WinForms access-key convention, giving F
            ' for Filter, L for Clear and P for the export button; pick an unused letter when
            ' adding a button so two buttons do not share a key.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' 24/02/2015 - Added permissions to prevent DesignPermissions from kicking in and allowing access to the 
            ' FilterPanelExpandedFilterLabel control
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ' Each filter-panel label, and each filter input and filter caption below, is given
            ' Visible as its design permission type; a control added later without the same line
            ' will not share that setting.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The tab, the export button, the grid and all but one visible grid column carry the
            ' same security group string; it is repeated as a literal each time, so renaming the
            ' group means changing every occurrence.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Stock Cages for Picking"}
            GridTab.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            ExportToExcelButton = New Button() With {.Caption = "Ex&port To Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
            ExportToExcelButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Location is the only filter marked IsRequired, and its label caption ends in an
            ' asterisk to match; the caption is a plain literal, so the marker and the flag must
            ' be kept in step by hand.
            LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location: *"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The remaining combo boxes and text boxes are optional filters; each control's Name
            ' string repeats its property name, so keep the two equal when renaming.
            DispatchOrderPriorityIDFilterComboBox = New ComboBox() With {.Name = "DispatchOrderPriorityIDFilterComboBox", .IsFilter = True, .Height = 23}
            DispatchOrderPriorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            DispatchOrderPriorityIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pick Priority:"}
            DispatchOrderPriorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            StockLocationStockLocationIDFilterComboBox = New ComboBox() With {.Name = "StockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            StockLocationStockLocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Location:"}
            StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            HandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ' Only when the application instance is Custom does the handling-unit text box get a
            ' ReadOnly app-instance permission; in every other instance that setting is not
            ' touched, and no other control in this constructor depends on the instance.
            If APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.Custom Then HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
            HandlingUnitStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}
            HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The stock cage text box is built like the handling-unit one but gets no app-instance
            ' permission, so the Custom instance does not change it.
            StockCageStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "StockCageStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            StockCageStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage:"}
            StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' Six bookkeeping columns come first, each a Text column with Hidden permission, so
            ' they belong to the grid's column set without being shown; their names are literal
            ' strings rather than list field constants. Only the error button column gives a
            ' value, 21, in the fourth argument and is pinned left instead of unpinned.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Parent-level id columns are numeric and hidden, carrying these values on each row
            ' without displaying them; their names come from the stock-cage list's field
            ' constants, so a renamed field there must be renamed here too.
            Grid_Columns.DispatchOrderPriorityID = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.DISPATCHORDERPRIORITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockCageStockLocationID = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationStockLocationID = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The child level repeats several of the parent's ids (priority, location, stock
            ' location, traffic light) but takes its names from the
            ' DispatchOrderStockLocation_List field constants; it also holds DispatchOrderID and
            ' StockLocationID, which the parent level does not.
            Grid_Columns.Child.DispatchOrderID = New GridColumn(DispatchOrderStockLocation_List.Fields.DISPATCHORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.DispatchOrderPriorityID = New GridColumn(DispatchOrderStockLocation_List.Fields.DISPATCHORDERPRIORITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Handling unit and stock cage names are hidden at the child level, while the parent
            ' level shows the same values as read-only columns.
            Grid_Columns.Child.HandlingUnitStockLocationName = New GridColumn(DispatchOrderStockLocation_List.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.LocationID = New GridColumn(DispatchOrderStockLocation_List.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.StockCageStockLocationName = New GridColumn(DispatchOrderStockLocation_List.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.StockLocationID = New GridColumn(DispatchOrderStockLocation_List.Fields.STOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.StockLocationStockLocationID = New GridColumn(DispatchOrderStockLocation_List.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.TrafficLightID = New GridColumn(DispatchOrderStockLocation_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Visible parent columns are ReadOnly, so the grid displays this data but does not
            ' edit it; each also carries the picking security group.
            Grid_Columns.LocationName = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationStockLocationName = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HandlingUnitStockLocationName = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling Unit", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockCageStockLocationName = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, "Stock Cage", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Count columns are numeric, right-aligned and given "n0" in both format slots, the
            ' standard .NET numeric format with group separators and no decimals, so 12345 shows
            ' as 12,345 under an English culture. The vbCrLf in the caption splits the header over
            ' two lines.
            Grid_Columns.DispatchOrderCount = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.DISPATCHORDERCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Dispatch Orders", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.AllDispatchOrderAssetCount = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.ALLDISPATCHORDERASSETCOUNT, ColumnType.Numeric, "No of Assets" & vbCrLf & "on Dispatch Orders", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.TotalAssetCount = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.TOTALASSETCOUNT, ColumnType.Numeric, "No of Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Date columns use ColumnType.Text with the custom pattern "dd MMM yyyy" (two-digit
            ' day, abbreviated month name, four-digit year) in both format slots, and are centred;
            ' the child level repeats this definition under its own list's field name.
            Grid_Columns.AvailableToProcessDate = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.AVAILABLETOPROCESSDATE, ColumnType.Text, "Available to" & vbCrLf & "Pick Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Pick priority appears on both levels with the same caption and arguments, differing
            ' only in which list supplies the field name.
            Grid_Columns.PriorityName = New GridColumn(DispatchOrderStockLocation_StockCageFullList.Fields.PRIORITYNAME, ColumnType.Text, "Pick" & vbCrLf & "Priority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Child display columns follow the same pattern as the visible parent ones: read-only,
            ' the picking security group, and two-line captions where the header is long.
            Grid_Columns.Child.DispatchOrderNoText = New GridColumn(DispatchOrderStockLocation_List.Fields.DISPATCHORDERNOTEXT, ColumnType.Text, "Dispatch Order", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.ConsignmentClientName = New GridColumn(DispatchOrderStockLocation_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.DispatchOrderAssetCount = New GridColumn(DispatchOrderStockLocation_List.Fields.DISPATCHORDERASSETCOUNT, ColumnType.Numeric, "No of Assets" & vbCrLf & "on Dispatch Order", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.Child.AvailableToProcessDate = New GridColumn(DispatchOrderStockLocation_List.Fields.AVAILABLETOPROCESSDATE, ColumnType.Text, "Available to" & vbCrLf & "Pick Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.Child.PriorityName = New GridColumn(DispatchOrderStockLocation_List.Fields.PRIORITYNAME, ColumnType.Text, "Pick" & vbCrLf & "Priority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two button columns are the only ones of ColumnType.Button; both are Visible,
            ' pinned right and captioned with a trailing ">>", and they are named by literal
            ' strings rather than list field constants.
            Grid_Columns.Child.EditDispatchOrder_ProcessingButton = New GridColumn("GRID_EDITDISPATCHORDER_PROCESSINGBUTTON", ColumnType.Button, "Picking >>", 82, PinnedColumnPosition.Right, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column whose security group is "Dispatch Order Detail" and the only
            ' one passing True as its seventh argument; keep both when copying this definition,
            ' since every other column differs from it there.
            Grid_Columns.Child.EditDispatchOrderButton = New GridColumn("GRID_EDITDISPATCHORDERBUTTON", ColumnType.Button, "Dispatch Order >>", 128, PinnedColumnPosition.Right, PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Detail", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built last, so every Grid_Columns property it may read through the type is already
            ' assigned. The later arguments name the parent's stock-cage id and the child list's
            ' stock location id; renaming either field constant means updating this call together
            ' with the matching column definitions. Its security group string is the same as the
            ' tab's and the export button's.
            Grid = New Grid("Grid", GetType(Grid_Columns), DispatchOrderStockLocation_StockCageFullList.Fields.STOCKCAGESTOCKLOCATIONID, PermissionType.Visible, False, True, True, True, False, False, "Dispatch Order Picking", False, DispatchOrderStockLocation_List.Fields.STOCKLOCATIONID,
                            DispatchOrderStockLocation_StockCageFullList.Fields.STOCKCAGESTOCKLOCATIONID, DispatchOrderStockLocation_List.Fields.STOCKLOCATIONID, False, False)

            ' The strip holds only the grid tab, and the string passed equals GridTab's Name.
            ' UseCustomKeyHandlers receives the stored configuration, so this call must stay after
            ' _cfg is assigned.
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region " Grid Definition "
        ''' <summary>
        ''' Serves only as a holder of shared column definitions for the parent level, with Child
        ''' holding the nested level; the values belong to the type rather than to a Fields
        ''' instance, so building a second Fields replaces them for every holder of the type.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property [COLUMN_ISVALID] As GridColumn
            Public Shared Property [COLUMN_HASCHANGED] As GridColumn
            Public Shared Property [COLUMN_ISDELETED] As GridColumn
            Public Shared Property [COLUMN_ERRORFLAG] As GridColumn

            Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
            Public Shared Property [COLUMN_ERRORTEXT] As GridColumn

            Public Shared Property [DispatchOrderPriorityID] As GridColumn
            Public Shared Property [LocationID] As GridColumn
            Public Shared Property [StockCageStockLocationID] As GridColumn
            Public Shared Property [StockLocationStockLocationID] As GridColumn
            Public Shared Property [TrafficLightID] As GridColumn
            Public Shared Property [LocationName] As GridColumn
            Public Shared Property [StockLocationStockLocationName] As GridColumn
            Public Shared Property [HandlingUnitStockLocationName] As GridColumn
            Public Shared Property [StockCageStockLocationName] As GridColumn

            ''' <summary>
            ''' The count and date columns here are parent-level only; the child level has its own
            ''' per-order asset count rather than these totals.
            ''' </summary>
            Public Shared Property [DispatchOrderCount] As GridColumn
            Public Shared Property [AllDispatchOrderAssetCount] As GridColumn
            Public Shared Property [TotalAssetCount] As GridColumn
            Public Shared Property [AvailableToProcessDate] As GridColumn
            Public Shared Property [PriorityName] As GridColumn

            ''' <summary>
            ''' Several names here repeat the parent's, so code must qualify with Child to reach the
            ''' second-level column rather than the parent one of the same name.
            ''' </summary>
            Public Structure Child
                Public Shared Property [DispatchOrderID] As GridColumn
                Public Shared Property [DispatchOrderPriorityID] As GridColumn
                Public Shared Property [HandlingUnitStockLocationName] As GridColumn
                Public Shared Property [LocationID] As GridColumn
                Public Shared Property [StockCageStockLocationName] As GridColumn
                Public Shared Property [StockLocationID] As GridColumn
                Public Shared Property [StockLocationStockLocationID] As GridColumn
                Public Shared Property [TrafficLightID] As GridColumn

                Public Shared Property [DispatchOrderNoText] As GridColumn
                Public Shared Property [ConsignmentClientName] As GridColumn
                Public Shared Property [DispatchOrderAssetCount] As GridColumn
                Public Shared Property [AvailableToProcessDate] As GridColumn
                Public Shared Property [PriorityName] As GridColumn

                ''' <summary>
                ''' Named by the literal strings given in the constructor rather than list field
                ''' constants, and the only Button-type entries in either structure.
                ''' </summary>
                Public Shared Property [EditDispatchOrder_ProcessingButton] As GridColumn
                Public Shared Property [EditDispatchOrderButton] As GridColumn
            End Structure
        End Structure
        ''' <summary>
        ''' Nothing until the last steps of the constructor assign it; anything reading it earlier
        ''' during construction would get no grid.
        ''' </summary>
        Public Property Grid As Grid
#End Region

    End Class
End Namespace
