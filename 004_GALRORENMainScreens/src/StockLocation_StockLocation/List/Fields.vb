' Builds and holds every control of a stock-location list screen: the header labels, the filter
' panel, one editable grid and the tab strip that hosts it. The host screen reaches them through
' the properties declared under the IFields interface. The constructor does all the work, in a
' fixed order. The shared Grid_Columns properties are filled before the Grid is created from that
' structure's type, and the configuration is stored before the tab strip uses it. Because those
' column properties are Shared, each new instance replaces the column objects that all instances
' see.
Option Strict Off
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Reports

Namespace StockLocation_StockLocation.List

    ''' <summary>
    ''' Exposes the controls as settable properties, so the host can read or swap any of them after
    ''' construction.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so the tab strip can be given its custom key handlers at the end of the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Builds the controls in dependency order. _cfg must be set before
        ''' Tabs.UseCustomKeyHandlers runs. The Grid_Columns shared properties must be set before
        ''' the Grid is created.
        ''' </summary>
        Sub New(configuration As Configuration)
            ' Sets the screen identifier first, before any control is created.
            AppScreenID = 4705
            _cfg = configuration
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14.0F), .ForeColor = System.Drawing.Color.White, .Caption = "Stock Locations"}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12.0F), .ForeColor = System.Drawing.Color.Yellow}
            ' The caption is built once, from the current user at construction time, as the
            ' display name, a spaced hyphen and the role. It does not follow later changes to the
            ' current user. The label is right-aligned and not auto-sized, so long text stays
            ' inside the label's fixed width.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = System.Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = System.Drawing.Color.White}
            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons carry "<<" and ">>" to show direction, and both
            ' filter-panel labels read "Filters". The collapsed label uses vertical text so it
            ' fits the narrow collapsed panel.
            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' In the WinForms convention, the ampersand marks the next letter as the access key.
            ' It gives F for Filter and L for Clear, so the two keys do not clash.
            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption. Each RGB component is converted to Byte and then to
            ' Integer. A literal outside 0 to 255 would throw an OverflowException here, at
            ' construction.
            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True), .ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}

            ' The filter-panel labels are given Read as their design permission, so only reading
            ' is granted for them.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' The tab's Name "Grid" matches the default tab name passed to the TabStrip below and
            ' the gridName used for the grid.
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Stock Locations"}
            GridTab.ControlPermissions.SecurityGroup = "Data Admin"
            ' The cancel button gets no security group, unlike the save and export buttons.
            ' DefaultTabStop is False on cancel and save, which leaves them out of the default tab
            ' sequence.
            GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton",
                                                                                        .Caption = "&Cancel",
                                                                                        .Height = 29,
                                                                                        .DefaultTabStop = False}
            ' Save is marked as a data action and put in the "Data Admin" group, the same group as
            ' the tab, the grid and the editable columns.
            GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True,
                                                                                        .Caption = "&Save",
                                                                                        .Height = 29,
                                                                                        .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "Data Admin"
            ' Export is put in "Data Admin" but not marked as a data action, so it is set apart
            ' from save in that respect.
            ExportToExcelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
            ExportToExcelButton.ControlPermissions.SecurityGroup = "Data Admin"

            ' The only filter built with IsRequired = True. Its label caption ends with "*" to
            ' show this.
            LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}

            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Location: *"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' A free-text filter on the location name. It is not required, so it can be left
            ' blank.
            StockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}

            StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stock Location:"}
            StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' The pickers show day/month/year. Both bound strings use 01 for the day and the
            ' month, so CDate parses them the same way under day-first and month-first cultures.
            ' The allowed range is 1 January 1900 to 1 January 2050.
            LastStocktakeDateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "LastStocktakeDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}

            LastStocktakeDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
            LastStocktakeDateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Last Stocktake Date From:"}
            LastStocktakeDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' Set up the same way as the From picker. Nothing in this file checks that From is on
            ' or before To.
            LastStocktakeDateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "LastStocktakeDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}

            LastStocktakeDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
            LastStocktakeDateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Last Stocktake Date To:"}
            LastStocktakeDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' A checkbox filter whose label "Active Only?:" frames it as a yes/no restriction
            ' rather than a required value.
            IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}

            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' The same "Grid" string is used for the tab name and the TabStrip default, so the
            ' three names line up.
            Dim gridName As String = "Grid"
            ' The COLUMN_* entries are bookkeeping columns named by literal strings. All are text
            ' and all use PermissionType.Hidden.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column pinned to the left, and the only one given a number (21)
            ' after the caption slot. The other hidden columns pass Nothing there.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here on, column names come from the StockLocation_StockLocationList.Fields
            ' constants rather than literals, so the grid's column names follow that definition.
            ' Both ID columns are numeric and hidden.
            Grid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.LocationID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.StockLocationID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only data column with Read permission. It also differs from the others in
            ' passing True for the two flags after the four Falses, and 75 in the slot that
            ' follows them.
            Grid_Columns.StockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.StockLocationName, ColumnType.Text, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, True, True, 75, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two editable Boolean columns are centred and share the number 60. Apart from
            ' field name and caption, they differ only in one later argument: True here, False for
            ' IsExcludeFromStorageInvoicing.
            Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.IsActive, ColumnType.Boolean, "Active?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header caption over two lines. The same is done for the next two
            ' columns.
            Grid_Columns.IsExcludeFromStorageInvoicing = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.IsExcludeFromStorageInvoicing, ColumnType.Boolean, "Exclude From" & vbCrLf & "Storage Invoicing?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses "n0" for both format arguments. In .NET that means group separators and no
            ' decimals, so 1234.6 shows as 1,235 in an English culture. The column is
            ' right-aligned, as numbers usually are.
            Grid_Columns.DaysSinceLastStocktake = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.DaysSinceLastStocktake, ColumnType.Numeric, "Days Since" & vbCrLf & "Last Stocktake", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Declared as ColumnType.Text, with "dd MMM yyyy" for both format arguments: a
            ' two-digit day, an abbreviated month name and a four-digit year.
            Grid_Columns.LastStocktakeDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(StockLocation_StockLocationList.Fields.LastStocktakeDate, ColumnType.Text, "Last Stocktake" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Named with the literal "GRID_DELETEBUTTON" rather than a Fields constant. It is
            ' built as ColumnType.Delete with caption "X" and pinned to the right, opposite the
            ' error button on the left.
            Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", ColumnType.Delete, "X", 22, PinnedColumnPosition.Right, PermissionType.Read, False, True, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid gets Grid_Columns as a type, not as column values. It can reach the column
            ' definitions only through the shared properties, which is why all of them are
            ' assigned above this call. The third argument is the StockLocationID field name.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid(gridName,
                                                                GetType(Grid_Columns),
                                                                StockLocation_StockLocationList.Fields.StockLocationID,
                                                                PermissionType.Read,
                                                                False,
                                                                False,
                                                                False,
                                                                False,
                                                                True,
                                                                False,
                                                                "Data Admin",
                                                                True,
                                                                Nothing,
                                                                Nothing,
                                                                Nothing,
                                                                False,
                                                                False)
            ' A strip holding just the grid tab, with "Grid" as the default name, matching
            ' GridTab.Name. The custom key handlers need _cfg, which was stored at the start of
            ' the constructor.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nullable, but the constructor always sets it, so it is Nothing only if the host clears
        ''' it later.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' Holds the strip built at the end of the constructor, which has the single grid tab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        ''' <summary>
        ''' The grid's save and cancel buttons. Only save is restricted to "Data Admin".
        ''' </summary>
        Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Not assigned by the constructor, so it is Nothing until the host sets it.
        ''' </summary>
        Public Property Report_TabReport As GALROREN.Common.Reports.StockLocation_StockLocation.Excel.Report

        Public Property ExportToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button


        ''' <summary>
        ''' Each filter control is paired with a caption label. All of them are marked as filters
        ''' and are Read at design level.
        ''' </summary>
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property LocationIDFilterComboBox_Label As Labels.Label

        Public Property StockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationNameFilterTextBox_Label As Labels.Label

        Public Property LastStocktakeDateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property LastStocktakeDateFromFilterDatePicker_Label As Labels.Label

        Public Property LastStocktakeDateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property LastStocktakeDateToFilterDatePicker_Label As Labels.Label

        Public Property IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As Labels.Label

        ''' <summary>
        ''' Built from the Grid_Columns type after those shared columns are filled.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds no instance data. It serves only as a type whose shared properties carry the
        ''' grid's column definitions. Every Fields construction overwrites these same properties.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The first six columns are hidden bookkeeping columns that carry per-row state
            ''' alongside the data.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The data columns follow, in the order they are assigned in the constructor.
            ''' DeleteButton is last and pinned right.
            ''' </summary>
            Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsExcludeFromStorageInvoicing As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DaysSinceLastStocktake As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LastStocktakeDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class


End Namespace
