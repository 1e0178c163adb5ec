' Builds the controls of a list screen for repatriated assets awaiting dispatch or destruction
' approval. The constructor creates them once per instance: header labels, a collapsible filter
' panel with its buttons, one owner filter combo box, and a grid placed on the only tab. Grid
' column definitions are stored in shared properties of the nested Grid_Columns structure, and the
' grid is given that structure's type rather than column objects. The order of the constructor
' matters. Every column, including the two flag columns that the dropdown menu items take as
' arguments, is assigned before the grid is created. The tab strip is built last and wired to the
' configuration passed in.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_RepatAssetDispatchDestruction.List
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument. It is used only at the end of construction to set up
    ''' custom key handling on the tab strip.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "sc:VariableDeclarations"
    Public Property HeaderPanelTitleLabel As Labels.Label

    Public Property HeaderPanelSubTitleLabel As Labels.Label

    Public Property HeaderPanelUserInfoLabel As Labels.Label

    Public Property FilterPanelExpandedFilterLabel As Labels.Label

    Public Property FilterPanelCollapsedFilterLabel As Labels.Label

    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelClearButton As Buttons.Button

    Public Property Filter_ValidationLabel As Labels.Label

    ''' <summary>
    ''' This is a nullable screen identifier that each instance initialises to a fixed value.
    ''' Because the setter is public, a caller can replace it after construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5596

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    ''' <summary>
    ''' This is the only filter input on the screen. Its label text matches the header of the
    ''' owner-name grid column, and the grid's key field is the same owner client ID.
    ''' </summary>
    Public Property CompositeOwnerClientIDFilterComboBox As ComboBoxes.ComboBox
    Public Property CompositeOwnerClientIDFilterComboBox_Label As Labels.Label

    Public Property Grid As Grids.Grid

#End Region

    ''' <summary>
    ''' Every control is created eagerly, and the public properties are assigned once here. The
    ''' shared column definitions in Grid_Columns are reassigned each time a Fields instance is
    ''' constructed, so all instances end up sharing the latest set.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Labels.Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Repat Assets (Dispatch and Destruction Approval)"
        }

        HeaderPanelSubTitleLabel = New Labels.Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The user's name and role are joined into a single string when the object is constructed.
        ' If the current user changes later, this caption is not updated.
        HeaderPanelUserInfoLabel = New Labels.Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New Labels.Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }

        ' This label has the same caption and font as the expanded label but draws its text
        ' vertically. It is the label that goes with the panel's collapsed state.
        FilterPanelCollapsedFilterLabel = New Labels.Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = Windows.Forms.Orientation.Vertical
        }

        ' Collapse and expand use "<<" and ">>" captions. All four filter panel buttons share a
        ' height of 29.
        FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

        ' The label starts with an empty caption so that nothing shows until a filter check writes
        ' a message into it. Its colour is a yellow given as RGB components.
        Filter_ValidationLabel = New Labels.Label() With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' The three filter panel labels get a design-time permission of Viewable. The filter combo
        ' box and its label get the same setting further down.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Viewable
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Viewable
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Viewable

        ' The tab caption repeats the header title. Access to the tab is tied to the same security
        ' group that most grid columns and the grid itself use.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Repat Assets (Dispatch and Destruction Approval)"}
        GridTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

        CompositeOwnerClientIDFilterComboBox = New ComboBoxes.ComboBox() With {.Name = "CompositeOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Viewable
        CompositeOwnerClientIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner (or Suggested):"}
        CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Viewable

        ' The six COLUMN_ bookkeeping columns are plain text columns with no caption. The
        ' positional arguments run name, column type, caption and width. Of these six, only the
        ' error button column sets a width (21) and pins itself to the left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These ID columns take their names from the data layer's field constants, so each grid
        ' column lines up with a field of the list's data by name. They have no caption and no
        ' width.
        Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeOwnerClientID = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.COMPOSITEOWNERCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These two checkbox columns must be assigned before the dropdown column is built. The
        ' menu items there receive them as their last argument.
        Grid_Columns.IsApprovable = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.ISAPPROVABLE, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsDispatchable = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.ISDISPATCHABLE, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The name columns are read-only and tied to the Asset Repatriation security group. The
        ' vbCrLf in the caption splits the header over two lines, giving "Owner" above "(or
        ' Suggested)".
        Grid_Columns.CompositeOwnerClientName = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is a read-only separator column 5 wide. It divides the identifying columns from the
        ' count columns after it.
        Grid_Columns.PostSeparator125208 = New GridColumn("PostSeparator125208", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each count column is a read-only integer column 60 wide and right-aligned. Its summary
        ' type is SUM, with the .NET "n0" format, so 1234.0 is shown as "1,234" in an en-US
        ' culture.
        Grid_Columns.AllOwnersNotificationExpiredCount = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.ALLOWNERSNOTIFICATIONEXPIREDCOUNT, ColumnType.Integer, "Industry List" & vbCrLf & "Notfication Expired", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.SUM, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.DispatchRequiredCount = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.DISPATCHREQUIREDCOUNT, ColumnType.Integer, "Dispatch" & vbCrLf & "Required", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.SUM, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ApprovedForDispatchCount = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.APPROVEDFORDISPATCHCOUNT, ColumnType.Integer, "Dispatch" & vbCrLf & "Approved", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.SUM, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ApprovedForDestructionCount = New GridColumn(SalesOrderLine_RepatAssetDispatchDestructionList.Fields.APPROVEDFORDESTRUCTIONCOUNT, ColumnType.Integer, "Destruction" & vbCrLf & "Approved", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.SUM, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' This column is pinned to the right, 118 wide, and gated by the Universal Full Access
        ' group. Each of its two menu items receives a flag column: Dispatch Orders gets
        ' IsDispatchable and Approve for Destruction gets IsApprovable. The items also differ in
        ' the two boolean arguments, True/True for the first and False/False for the second. Had
        ' those columns not been assigned above, Nothing would be passed here instead.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "Related Actions >>", 118, PinnedColumnPosition.Right, PermissionType.Viewable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New Generic.List(Of DropDownButtonMenuItem)() From {New DropDownButtonMenuItem("GRID_VIEWDISPATCHORDERBUTTON", "Dispatch Orders >>", Nothing, "GridDropdownButton", "Dispatch Order List", True, True, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.IsDispatchable),
            New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON", "Approve for Destruction >>", Nothing, "GridDropdownButton", "Destruction Approval", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.IsApprovable)}, Nothing, Nothing, Nothing)

        ' The grid receives the Grid_Columns type, so it can only see columns that are already
        ' assigned. That is why this line comes after every column assignment. The composite owner
        ' client ID field is passed as the grid's key field.
        Grid = New Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList.Fields.COMPOSITEOWNERCLIENTID, PermissionType.Viewable, False, False, False, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

        ' This strip holds a single tab. The "Grid" string passed with it matches GridTab.Name.
        Tabs = New TabStrip(New Generic.List(Of Tab)({GridTab}), "Grid")
        ' Key handling is configured only after the tab strip exists. This is the only point in
        ' construction that reads the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "sc:GridColumnDeclarations"
    ''' <summary>
    ''' All members are Shared, so the structure works as a holder for column definitions rather
    ''' than a value type that gets instantiated. The grid refers to it through GetType, and the
    ''' constructor fills every property before that happens.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property CompositeOwnerClientID As GridColumn
        Public Shared Property ConsignmentClientID As GridColumn
        Public Shared Property IsApprovable As GridColumn
        Public Shared Property IsDispatchable As GridColumn
        Public Shared Property CompositeOwnerClientName As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn

        Public Shared Property PostSeparator125208 As GridColumn
        Public Shared Property AllOwnersNotificationExpiredCount As GridColumn
        Public Shared Property DispatchRequiredCount As GridColumn
        Public Shared Property ApprovedForDispatchCount As GridColumn
        Public Shared Property ApprovedForDestructionCount As GridColumn

        Public Shared Property GridDropdownButton As GridColumn
    End Structure
#End Region
End Class
End Namespace
