' Builds, in its constructor, every control the asset overview list screen exposes: header labels,
' filter panel buttons and labels, four filter inputs with their labels, three action buttons, a
' one-tab strip and a grid with its column set. All controls are created once in the constructor
' and then read through public properties that implement IFields. Column definitions live in
' shared properties of the nested Grid_Columns structure and are assigned before the grid is
' created from GetType(Grid_Columns), so that type's properties are already populated when the
' grid receives it. Because those properties are shared, constructing another Fields instance
' replaces the column objects seen by every instance.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Asset_Overview.List

Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only so the constructor can pass it to the tab strip's custom key handlers; nothing
    ''' else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The order of steps matters in two places: the grid columns must be assigned before the Grid
    ''' is built, and GridTab must exist before the TabStrip is built from a list containing it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        'Header Panel Components
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Overview"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is concatenated once from WFSV.CurrentUser at construction, so it does not
        ' follow later user changes unless reassigned; AutoSize is off so the TopRight alignment
        ' keeps the text pinned to the right edge of a fixed box.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        'Filter Panel Components
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Same caption as the expanded label but drawn vertically, and paired with the ">>" expand
        ' button, just as the expanded label is paired with the "<<" collapse button.
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' The ampersand marks the access-key letter: F for Filter here and L for Clear below, and
        ' later A, K and D on the three action buttons, so all five letters are distinct; keep
        ' them unique when renaming captions.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and is given a bold-weight font and a light yellow colour
        ' (RGB 255, 247, 91) so validation text stands out against the white filter labels.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        'Do we have any permissioned items.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
        ' These filter-panel labels, and every filter input and filter label further down, get
        ' DesignPermissionType Deny, while the buttons above are left without any permission
        ' setting.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny

        ' The tab Name "Grid" is the same string later passed to the TabStrip constructor, so
        ' renaming one without the other breaks that match.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Asset Overview"}
        ' "Asset Overview" is also the security group given to the grid and to most visible
        ' columns, so one permission group covers the tab, the grid and those columns.
        GridTab.ControlPermissions.SecurityGroup = "Asset Overview"

        ' Unlike the two storage buttons, this one is created with IsDataAction False and belongs
        ' to its own security group.
        EditStockLocation_CompleteButton = New Button() With {.Caption = "Complete Stock C&age Layer >>", .Name = "EditStockLocation_Complete", .Height = 29, .IsDataAction = False}
        EditStockLocation_CompleteButton.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"

        ' Add and End share the "Asset Storage" security group, so a single permission grants or
        ' withholds both buttons together.
        AssetStorage_AddButton = New Button() With {.Caption = "Start Stoc&k Cage Storage", .Name = "AssetStorage_Add", .Height = 29, .IsDataAction = True}
        AssetStorage_AddButton.ControlPermissions.SecurityGroup = "Asset Storage"

        AssetStorage_EndButton = New Button() With {.Caption = "En&d Stock Cage Storage", .Name = "AssetStorage_End", .Height = 29, .IsDataAction = True}
        AssetStorage_EndButton.ControlPermissions.SecurityGroup = "Asset Storage"

        ' Location and stock cage reference are the only filters with IsRequired True, and only
        ' their label captions end in "*"; keep the flag and the asterisk in step when changing
        ' which filters are mandatory.
        LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
        LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location: *"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny
        InStockStockCageStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "InStockStockCageStockLocationNameFilterTextBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        InStockStockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
        InStockStockCageStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref: *"}
        InStockStockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny
        ' The layer and year filters are optional, so they set IsFilter without IsRequired and
        ' their labels carry no asterisk.
        InStockStockLayerStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "InStockStockLayerStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        InStockStockLayerStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
        InStockStockLayerStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Layer:"}
        InStockStockLayerStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny
        ManufactureYearFilterComboBox = New ComboBox() With {.Name = "ManufactureYearFilterComboBox", .IsFilter = True, .Height = 23}
        ManufactureYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
        ManufactureYearFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Year of Manufacture:"}
        ManufactureYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

        ' The first six columns use literal names rather than Silos field constants and are all
        ' Text, Hidden and unpinned, except the error button, which is pinned left and is the only
        ' one of the six with a number (21) in the fourth argument.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Real data columns take their names from Silos.Asset_OverviewList.Fields constants;
        ' AssetID, LocationID and TrafficLightID are Numeric but Hidden, so their values are
        ' available in the rows without being displayed.
        Grid_Columns.AssetID = New GridColumn(Silos.Asset_OverviewList.Fields.ASSETID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The cage and layer name columns are hidden; only the combined full-name column further
        ' down is visible, pinned left.
        Grid_Columns.InStockStockCageStockLocationName = New GridColumn(Silos.Asset_OverviewList.Fields.INSTOCKSTOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InStockStockLayerStockLocationName = New GridColumn(Silos.Asset_OverviewList.Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(Silos.Asset_OverviewList.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Silos.Asset_OverviewList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible columns are the ones with PermissionType.Allow and a caption; each also carries
        ' a number in the eleventh argument (25 or 50 for most, 152 for the full stock location
        ' name) and a security group name.
        Grid_Columns.AssetSerialNo = New GridColumn(Silos.Asset_OverviewList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, 25, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf inside a caption splits the header into two lines, here "Stock Cage" over "Ref &
        ' Layer"; several other captions use the same pattern.
        Grid_Columns.InStockStockLayerStockLocationFullName = New GridColumn(Silos.Asset_OverviewList.Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, 152, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator is pinned left, so it sits with the left-pinned serial number and stock
        ' location columns; the second separator below is unpinned and falls among the scrolling
        ' columns.
        Grid_Columns.PostSeparator118039 = New GridColumn("PostSeparator118039", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ServiceContractName = New GridColumn(Silos.Asset_OverviewList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetStatusName = New GridColumn(Silos.Asset_OverviewList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator118003 = New GridColumn("PostSeparator118003", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column whose security group is "Failure Categories" rather than "Asset
        ' Overview", so its visibility can be governed separately.
        Grid_Columns.CriticalFailureCategoryName = New GridColumn(Silos.Asset_OverviewList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Failure Categories", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeOwnerClientName = New GridColumn(Silos.Asset_OverviewList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(Silos.Asset_OverviewList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 25, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New GridColumn(Silos.Asset_OverviewList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ModelGroupName = New GridColumn(Silos.Asset_OverviewList.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The year is right-aligned with a fixed number 60 in the fourth argument, and both format
        ' strings print whole numbers without group separators: 2019 is shown as 2019, not 2,019.
        Grid_Columns.ManufactureYear = New GridColumn(Silos.Asset_OverviewList.Fields.MANUFACTUREYEAR, ColumnType.Numeric, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Asset Overview", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The only Button-type column: its internal name "GRID_EDITASSETBUTTON" differs from the
        ' property name, it is pinned right, it is the only column with True in the seventh
        ' argument, and it belongs to the "Assets" security group.
        Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Deny, True, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid receives the Grid_Columns type rather than a list of column objects, the
        ' AssetID field name as its key column, and "Asset Overview" as its security group.
        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.Asset_OverviewList.Fields.ASSETID, PermissionType.Deny, False, False, True, False, False, False, "Asset Overview", False, Nothing, Nothing, Nothing, False, False)

        ' Holds GridTab as its only tab; the second argument "Grid" matches GridTab's Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Must run after the strip is built; this is the only place the stored configuration is
        ' used.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "Header Panel"
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "Filter Panel"
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Initialised to 5012 by the property initialiser before the constructor body runs; being
    ''' nullable, a consumer can clear it or replace it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5012

#End Region

#Region " Main Screen "

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab

    Public Property EditStockLocation_CompleteButton As Button
    Public Property AssetStorage_AddButton As Button
    Public Property AssetStorage_EndButton As Button

#End Region

    ''' <summary>
    ''' Each filter input has a companion property with the same name plus "_Label", and both are
    ''' created together in the constructor.
    ''' </summary>
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
    Public Property InStockStockCageStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property InStockStockCageStockLocationNameFilterTextBox_Label As Label
    Public Property InStockStockLayerStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property InStockStockLayerStockLocationNameFilterTextBox_Label As Label
    Public Property ManufactureYearFilterComboBox As ComboBox
    Public Property ManufactureYearFilterComboBox_Label As Label

#Region "Grid"

    Public Property Grid As Grid

    ''' <summary>
    ''' Used only as a holder of shared GridColumn properties whose type is handed to the grid;
    ''' nothing shown creates an instance, and every property is assigned by the Fields constructor
    ''' before the grid is built.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetID As GridColumn
        Public Shared Property InStockStockCageStockLocationName As GridColumn
        Public Shared Property InStockStockLayerStockLocationName As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property InStockStockLayerStockLocationFullName As GridColumn
        Public Shared Property PostSeparator118039 As GridColumn
        Public Shared Property ServiceContractName As GridColumn
        Public Shared Property AssetStatusName As GridColumn
        Public Shared Property PostSeparator118003 As GridColumn
        Public Shared Property CriticalFailureCategoryName As GridColumn
        Public Shared Property CompositeOwnerClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ModelGroupName As GridColumn
        Public Shared Property ManufactureYear As GridColumn
        Public Shared Property EditAssetButton As GridColumn
    End Structure

#End Region

End Class

End Namespace
