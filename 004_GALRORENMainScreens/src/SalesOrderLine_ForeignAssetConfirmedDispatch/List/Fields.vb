' Builds every control for a list screen of foreign assets awaiting dispatch or destruction, with
' header labels, a collapsible filter panel holding one originator filter, and a single tab
' containing a grid. Everything is created in the constructor and exposed through auto-implemented
' properties for the framework to read through IFields. Grid column definitions live in the shared
' properties of Grid_Columns, and the grid receives that structure's type rather than the column
' objects themselves. The order of steps matters: every column is assigned before the grid is
' built, and the configuration is stored before the tab strip uses it on the final line.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos


Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List
''' <summary>
''' Holds the control definitions only. It attaches no event handlers and loads no data, so filter
''' and grid behaviour must be wired up by whatever consumes these properties.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor argument; in this class its only use is enabling the tab strip's
    ''' custom key handling at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds the controls in dependency order, so reordering steps can leave a later call reading
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        AppScreenID = 5588

        ' Must be stored before the last line, which passes _cfg to Tabs.UseCustomKeyHandlers.
        _cfg = configuration

        ' Uses the same caption as GridTab below, so the header and the tab show identical text.
        HeaderPanelTitleLabel = New Controls.Labels.Label With {
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Foreign Assets (Dispatch and Destruction)"
        }

        ' Gets a font and colour but no caption here, so it stays blank unless something else sets
        ' its text.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
            .Font = Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Drawing.Color.Yellow
        }

        ' The caption is computed once, at construction, by joining the current user's display
        ' name and role with " - ". A display name "A" and role "B" give "A - B", and it won't
        ' change if the current user changes later. AutoSize is off so TopRight alignment can pin
        ' the text to the right edge of a fixed width.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Drawing.Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' The expanded and collapsed labels share the caption "Filters"; only the collapsed one is
        ' drawn vertically, to fit the narrow collapsed panel.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White
        }

        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' All four filter-panel buttons use the same height of 29 so they line up.
        FilterPanelCollapseButton = New Buttons.Button With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Buttons.Button With {
            .Caption = ">>",
            .Height = 29
        }

        ' The ampersand follows the usual WinForms access-key convention, marking F here and L in
        ' "C&lear".
        FilterPanelFilterButton = New Buttons.Button With {
            .Caption = "&Filter",
            .Height = 29
        }

        FilterPanelClearButton = New Buttons.Button With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' Starts with an empty caption, so nothing is shown until a validation message is written
        ' into it. Color.FromArgb with three arguments takes red, green and blue, giving RGB (255,
        ' 247, 91).
        Filter_ValidationLabel = New Controls.Labels.Label() With {
            .Caption = "",
            .Font = Helpers.StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Only these filter-panel labels and the filter combo box with its label get an explicit
        ' design permission; the buttons and header labels keep whatever the control defaults are.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' The Name "Grid" is the same string passed as the second TabStrip argument at the end, so
        ' keep the two in step if either is renamed.
        GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Foreign Assets (Dispatch and Destruction)"
        }

        ' Grid
        GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

        ' IsFilter marks this combo box as a filter input rather than an edit field; its height of
        ' 23 matches the other filter controls' styling rather than the 29 used by the buttons.
        OriginatorClientIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "OriginatorClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

        OriginatorClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' Paired with the combo box by the "_Label" suffix on the property name, and flagged with
        ' IsFilterLabel to match.
        OriginatorClientIDFilterComboBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Drawing.Color.White,
                .Caption = "Originator:"
            }

        OriginatorClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' The six COLUMN_* columns use literal names and are all Hidden text columns; they carry
        ' per-row state flags and error text and are never shown as data.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.textboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.textboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.textboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.textboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Unlike the other hidden state columns, this one has a width of 21 and is pinned left,
        ' though it is still created with Hidden permission.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.textboxcolumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.textboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden ID columns take their field names from the
        ' SalesOrderLine_ForeignAssetDispatchDestructionList.Fields constants, so each column
        ' binds to the matching data field.
        Grid_Columns.AssetTypeID = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ASSETTYPEID, Controls.Grids.ColumnType.integercolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.ConsignmentClientID = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.CONSIGNMENTCLIENTID, Controls.Grids.ColumnType.integercolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' HasDropdown must be assigned before GridDropdownButton, which receives this column as
        ' its last constructor argument; assigning it later would pass Nothing.
        Grid_Columns.HasDropdown = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.HASDROPDOWN, Controls.Grids.ColumnType.checkboxcolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ORIGINATORCLIENTID is also the key field handed to the Grid constructor, so this hidden
        ' column carries the row identity.
        Grid_Columns.OriginatorClientID = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ORIGINATORCLIENTID, Controls.Grids.ColumnType.integercolumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The three visible text columns are read-only and belong to the "Foreign Asset Handling"
        ' security group, the same group as the tab and the grid.
        Grid_Columns.OriginatorClientName = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ORIGINATORCLIENTNAME, Controls.Grids.ColumnType.textboxcolumn, "Originator", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.ConsignmentClientName = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.CONSIGNMENTCLIENTNAME, Controls.Grids.ColumnType.textboxcolumn, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.AssetTypeName = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ASSETTYPENAME, Controls.Grids.ColumnType.textboxcolumn, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A spacer column five units wide, visually separating the name columns from the count
        ' columns that follow.
        Grid_Columns.PostSeparator124929 = New Controls.Grids.GridColumn("PostSeparator124929", Controls.Grids.ColumnType.spacercolumn, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The ChrW(13) & ChrW(10) pair is a carriage return and line feed, splitting the header
        ' over two lines to fit a width of 60. The Sum summary with "n0" formatting shows whole
        ' numbers with group separators, so counts of 1200 and 34 total as "1,234" under an en-US
        ' culture.
        Grid_Columns.OriginatorEmailSentCount = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ORIGINATOREMAILSENTCOUNT, Controls.Grids.ColumnType.integercolumn, "Originator Email" & ChrW(13) & ChrW(10) & "Sent", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Same layout as the previous count column: two-line header, width 60, right-aligned and
        ' summed with "n0" formatting.
        Grid_Columns.OriginatorDaysExpiredCount = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ORIGINATORDAYSEXPIREDCOUNT, Controls.Grids.ColumnType.integercolumn, "Notfication" & ChrW(13) & ChrW(10) & "Expired", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        Grid_Columns.ApprovedForDispatchCount = New Controls.Grids.GridColumn(SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.APPROVEDFORDISPATCHCOUNT, Controls.Grids.ColumnType.integercolumn, "Dispatch" & ChrW(13) & ChrW(10) & "Approved", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Both menu items name "GridDropdownButton" as their column, which must match the name
        ' given to the dropdown column below. They differ in id, caption and target text and in
        ' the two Boolean flags (True, True here; False, False on the destruction item).
        Dim ROViewDispatchOrderButton As New Controls.Grids.DropDownButtonMenuItem("GRID_VIEWDISPATCHORDERBUTTON", "Dispatch Orders >>", Nothing, "GridDropdownButton", "Dispatch Order List", True, True, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)

        Dim RODestructionApprovalButton As New Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON", "Approve for Destruction >>", Nothing, "GridDropdownButton", "Destruction Approval", False, False, Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)

        ' The only ReadWrite grid column, pinned right with a width of 118, and secured by
        ' "Universal Full Access" rather than the screen's own group. Its menu is the two items
        ' above, and its final argument links it to the hidden HasDropdown checkbox column.
        Grid_Columns.GridDropdownButton = New Controls.Grids.GridColumn("GridDropdownButton", Controls.Grids.ColumnType.drggriddropdownbuttoncolumn, "Related Actions >>", 118, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New System.Collections.Generic.List(Of Controls.Grids.DropDownButtonMenuItem) From {
                ROViewDispatchOrderButton,
                RODestructionApprovalButton
            }, Nothing, Nothing, Grid_Columns.HasDropdown)


        ' Built only after every Grid_Columns property has been assigned, because it receives the
        ' structure's type rather than the column objects. Any column still Nothing at this point
        ' would be handed over unset.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), SalesOrderLine_ForeignAssetDispatchDestructionList.Fields.ORIGINATORCLIENTID, PermissionType.ReadWrite, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)


        ' The strip holds the single GridTab, and "Grid" matches that tab's Name.
        Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab) From {GridTab}, "Grid")

        ' Needs both Tabs, created on the previous line, and _cfg, stored near the start of the
        ' constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' These auto-implemented properties are all assigned by the constructor; only AppScreenID is
    ''' nullable, and it is always set to a value there.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
    Public Property FilterPanelClearButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button
    Public Property Filter_ValidationLabel As Controls.Labels.Label
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property OriginatorClientIDFilterComboBox As ComboBoxes.ComboBox
    Public Property OriginatorClientIDFilterComboBox_Label As Controls.Labels.Label
    Public Property Grid As Controls.Grids.Grid

    ''' <summary>
    ''' Because these properties are Shared, every construction of Fields overwrites them. They
    ''' therefore always hold the columns of the most recently constructed instance, which every
    ''' instance's Grid reaches through the same structure type.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As Controls.Grids.GridColumn
        Public Shared Property HasDropdown As Controls.Grids.GridColumn
        Public Shared Property OriginatorClientID As Controls.Grids.GridColumn
        Public Shared Property OriginatorClientName As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As Controls.Grids.GridColumn
        ''' <summary>
        ''' A hidden-free layout spacer with no data field behind it; its name is a literal string
        ''' rather than a Fields constant.
        ''' </summary>
        Public Shared Property PostSeparator124929 As Controls.Grids.GridColumn
        Public Shared Property OriginatorEmailSentCount As Controls.Grids.GridColumn
        Public Shared Property OriginatorDaysExpiredCount As Controls.Grids.GridColumn
        Public Shared Property ApprovedForDispatchCount As Controls.Grids.GridColumn
        ''' <summary>
        ''' Set last among the columns because its constructor reads HasDropdown.
        ''' </summary>
        Public Shared Property GridDropdownButton As Controls.Grids.GridColumn

    End Structure

End Class


End Namespace
