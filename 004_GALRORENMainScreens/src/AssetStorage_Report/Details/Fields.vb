' Creates and configures every control of the asset storage report screen: header labels, a
' collapsible filter panel with two required date pickers and three client, type and model combo
' boxes, two tabs with a CSV export button each, and two read-only grids. The class only builds
' objects and exposes them through properties that implement IFields; nothing here places them on
' a form or attaches events. Grid columns live in shared properties of two nested structures, and
' each grid receives its structure's type rather than an instance. The constructor keeps a fixed
' order: the configuration is stored first because the tab strip uses it in the last step, and
' each structure's columns are filled before the grid that takes its type is created.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace AssetStorage_Report.Details
    ''' <summary>
    ''' Holds the controls of one report screen. The constructor is the only code shown that assigns
    ''' them, but every property has a public setter, so other code can replace a control after
    ''' construction. The two column structures are the exception to per-instance state: their
    ''' members are Shared.
    ''' </summary>
    Public Class Fields

        Implements IFields

#Region " Private Fields "

        '********************************************************************************
        'This references the global configuration
        '********************************************************************************
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Header Panel "

        '****************************************************************************
        ' HeaderPanelTitle
        '****************************************************************************
        Public Property HeaderPanelTitleLabel As Label

        '****************************************************************************
        ' HeaderPanelSubTitle
        '****************************************************************************
        Public Property HeaderPanelSubTitleLabel As Label

        '****************************************************************************
        ' HeaderPanelUserInfo
        '****************************************************************************
        Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region " Filter Panel "

        '****************************************************************************
        ' FilterPanel ClearButton
        '****************************************************************************
        Public Property FilterPanelClearButton As Button

        '****************************************************************************
        ' FilterPanel FilterButton
        '****************************************************************************
        Public Property FilterPanelFilterButton As Button

        '****************************************************************************
        ' FilterPanel ExpandedFilterLabel
        '****************************************************************************
        Public Property FilterPanelExpandedFilterLabel As Label

        '****************************************************************************
        ' FilterPanel FilterLabel
        '****************************************************************************
        Public Property FilterPanelCollapsedFilterLabel As Label

        '****************************************************************************
        ' FilterPanel ExpandedCollapseButton
        '****************************************************************************
        Public Property FilterPanelCollapseButton As Button

        '****************************************************************************
        ' FilterPanel ExpandButton
        '****************************************************************************
        Public Property FilterPanelExpandButton As Button

        '****************************************************************************
        ' FilterPanel Filter_ValidationLabel
        '****************************************************************************
        Public Property Filter_ValidationLabel As Label

#End Region

#Region " General "

        ''' <summary>
        ''' The initializer runs before the constructor body, so the value is already set when New
        ''' starts. Because the type is Integer?, callers may also set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4366

#End Region

#Region " Tabs "

        ''' <summary>
        ''' Built at the end of the constructor from the two Tab objects. The strip receives those
        ''' references when it is created, so later assigning a new Tab to AssetStorageTab or
        ''' AssetStorage_SummaryTab does not change what the strip holds.
        ''' </summary>
        Public Property Tabs As TabStrip
            ''' <summary>
            ''' The extra indentation only groups these properties under Tabs. It has no effect in
            ''' the language. This tab's Name, "AssetStorage", is the same string passed as the
            ''' second argument of the TabStrip constructor.
            ''' </summary>
            Public Property AssetStorageTab As Tab
            ''' <summary>
            ''' The second tab in the strip. Its Name is "AssetStorage_Summary", and its caption
            ''' speaks of stock cages because the grid paired with it is keyed by stock cage
            ''' location rather than by order line.
            ''' </summary>
            Public Property AssetStorage_SummaryTab As Tab

#End Region

#Region " Grid "
        ''' <summary>
        ''' One export button for each tab and grid. Both are created with IsDataAction set to False
        ''' and share the "Asset Storage" security group that both tabs use.
        ''' </summary>
        Public Property ExportAssetStorageButton As Button
        Public Property ExportAssetStorage_SummaryButton As Button

        ''' <summary>
        ''' Start of the date range. It is required, and its FormatString "dd/MM/yyyy" puts the day
        ''' first, so a maintainer reading or setting values by text must keep day and month in that
        ''' order.
        ''' </summary>
        Public Property FromDateFilterDatePicker As DatePicker
            Public Property FromDateFilterDatePicker_Label As Label

        ''' <summary>
        ''' Configured exactly like FromDateFilterDatePicker (format, required flag, limits, filter
        ''' flag, height). Only its name and its label caption differ.
        ''' </summary>
        Public Property ToDateFilterDatePicker As DatePicker
            Public Property ToDateFilterDatePicker_Label As Label

        ''' <summary>
        ''' The only combo box created with IsRequired = True. Its label caption ends in "*",
        ''' matching the date pickers, so the required marker in the text follows the flag.
        ''' </summary>
        Public Property ConsignmentClientIDFilterComboBox As ComboBox
            Public Property ConsignmentClientIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Optional filter. It is created without IsRequired, and its label has no "*". Nothing in
        ''' this constructor links its items to the model combo below.
        ''' </summary>
        Public Property AssetTypeIDFilterComboBox As ComboBox
            Public Property AssetTypeIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Optional model filter, set up the same way as the asset type combo: IsFilter only, no
        ''' required flag, and no asterisk on the label.
        ''' </summary>
        Public Property AssetModelIDFilterComboBox As ComboBox
            Public Property AssetModelIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Detail grid with one row per record of AssetStorage_List. Its columns are the Shared
        ''' properties of AssetStorageGrid_Columns, which must hold values before the Grid
        ''' constructor receives that structure's type.
        ''' </summary>
        Public Property AssetStorageGrid As Grid
            ''' <summary>
            ''' The structure has only Shared properties, so it is never instantiated and its values
            ''' belong to the type, not to a Fields object. A second Fields constructed in the same
            ''' process overwrites these columns for every existing instance too. Friend limits
            ''' access to the assembly.
            ''' </summary>
            Friend Structure AssetStorageGrid_Columns
                ''' <summary>
                ''' The six COLUMN_ entries are hidden Text columns keyed by literal names, not by
                ''' AssetStorage_List fields. The summary structure repeats them with the same
                ''' arguments.
                ''' </summary>
                Public Shared Property COLUMN_ISVALID As GridColumn
                Public Shared Property COLUMN_HASCHANGED As GridColumn
                Public Shared Property COLUMN_ISDELETED As GridColumn
                Public Shared Property COLUMN_ERRORFLAG As GridColumn
                Public Shared Property COLUMN_ERRORBUTTON As GridColumn
                Public Shared Property COLUMN_ERRORTEXT As GridColumn

                ''' <summary>
                ''' These five ID columns are hidden Number columns with no caption. They carry keys
                ''' for rows rather than showing data. ConsignmentClientID, AssetTypeID and
                ''' AssetModelID share their names with the three filter combo boxes.
                ''' </summary>
                Public Shared Property AssetID As GridColumn
                Public Shared Property AssetModelID As GridColumn
                Public Shared Property AssetTypeID As GridColumn
                Public Shared Property ConsignmentClientID As GridColumn
                Public Shared Property SalesOrderLineID As GridColumn
                ''' <summary>
                ''' From here on the visible columns are ReadOnly and belong to the "Asset Storage"
                ''' group, except the separators, which pass no group, and EditAssetButton, which
                ''' uses "Assets".
                ''' </summary>
                Public Shared Property AssetSerialNo As GridColumn
                Public Shared Property HandlingUnitStockLocationName As GridColumn
                Public Shared Property StockLayerStockLocationFullName As GridColumn
                ''' <summary>
                ''' A narrow Separator column keyed by its own literal name. The three separators
                ''' split the visible columns into location, classification, order and
                ''' storage-duration blocks.
                ''' </summary>
                Public Shared Property PostSeparator107143 As GridColumn
                Public Shared Property ServiceContractName As GridColumn
                Public Shared Property AssetStatusName As GridColumn
                Public Shared Property CriticalFailureCategoryName As GridColumn
                Public Shared Property AssetTypeName As GridColumn
                Public Shared Property AssetModelName As GridColumn
                Public Shared Property PostSeparator107131 As GridColumn
                Public Shared Property ConsignmentClientName As GridColumn
                Public Shared Property SalesOrderNo As GridColumn
                ''' <summary>
                ''' Declared as a Text column even though it is given date-time format strings. This
                ''' is the only visible column aligned MiddleCenter.
                ''' </summary>
                Public Shared Property CheckedInDateTime As GridColumn
                Public Shared Property PostSeparator107136 As GridColumn
                ''' <summary>
                ''' The only column of this grid given ColumnSummaryType.Sum, together with a
                ''' numeric summary format.
                ''' </summary>
                Public Shared Property StorageDayCount As GridColumn

                ''' <summary>
                ''' The only column in this structure whose type is Button. Its declaration comes
                ''' last, matching its assignment last in the constructor.
                ''' </summary>
                Public Shared Property EditAssetButton As GridColumn
            End Structure
        ''' <summary>
        ''' Summary grid with one row per record of AssetStorage_SummaryList. Its columns are filled
        ''' from its own structure in the same way as the detail grid's.
        ''' </summary>
        Public Property AssetStorage_SummaryGrid As Grid
            ''' <summary>
            ''' Same Shared, never-instantiated pattern as AssetStorageGrid_Columns. This set has no
            ''' AssetID, sales order or check-in columns and no button column, but it adds the stock
            ''' cage ID and name plus two totals.
            ''' </summary>
            Friend Structure AssetStorage_SummaryGrid_Columns
                Public Shared Property COLUMN_ISVALID As GridColumn
                Public Shared Property COLUMN_HASCHANGED As GridColumn
                Public Shared Property COLUMN_ISDELETED As GridColumn
                Public Shared Property COLUMN_ERRORFLAG As GridColumn
                Public Shared Property COLUMN_ERRORBUTTON As GridColumn
                Public Shared Property COLUMN_ERRORTEXT As GridColumn

                Public Shared Property AssetModelID As GridColumn
                Public Shared Property AssetTypeID As GridColumn
                Public Shared Property ConsignmentClientID As GridColumn
                ''' <summary>
                ''' Hidden column whose source field, STOCKCAGESTOCKLOCATIONID, is also passed as
                ''' the third argument when AssetStorage_SummaryGrid is constructed.
                ''' </summary>
                Public Shared Property StockCageStockLocationID As GridColumn
                ''' <summary>
                ''' In the summary grid, this column, StockCageStockLocationName and the separator
                ''' after them are all pinned Left. This keeps the location block together at the
                ''' left edge.
                ''' </summary>
                Public Shared Property HandlingUnitStockLocationName As GridColumn
                Public Shared Property StockCageStockLocationName As GridColumn
                Public Shared Property PostSeparator107345 As GridColumn
                Public Shared Property ServiceContractName As GridColumn
                Public Shared Property AssetStatusName As GridColumn
                Public Shared Property CriticalFailureCategoryName As GridColumn
                Public Shared Property AssetTypeName As GridColumn
                Public Shared Property AssetModelName As GridColumn
                Public Shared Property ConsignmentClientName As GridColumn
                ''' <summary>
                ''' Both total columns use ColumnSummaryType.Sum with the same formats as
                ''' StorageDayCount in the detail grid.
                ''' </summary>
                Public Shared Property TotalAssetCount As GridColumn
                Public Shared Property TotalStorageDayCount As GridColumn

            End Structure
#End Region

        ''' <summary>
        ''' Builds everything in a fixed order: stores the configuration, then creates the header,
        ''' filter panel, tabs, buttons and filters, then both grids' columns and grids, then the
        ''' tab strip. The user-info caption joins WFSV.CurrentUser.DisplayName, " - " and UserRole
        ''' once, at this point. A later change of user does not update the label unless other code
        ''' resets it.
        ''' </summary>
        Public Sub New(configuration As Configuration)


            '****************************************************************************
            ' Configuration (which contains all formatting and fonts for each theme)
            '****************************************************************************
            _cfg = configuration


            '****************************************************************************
            ' HeaderPanelTitle
            '****************************************************************************
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Asset Storage Report"
            }

            '****************************************************************************
            ' HeaderPanelSubTitle
            '****************************************************************************
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            '****************************************************************************
            ' Header UserInfo
            '****************************************************************************
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            '****************************************************************************
            ' FilterPanel Controls
            '****************************************************************************
            FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' Same caption, font and colour as the expanded label, but with TextOrientation set to
            ' Vertical. The two labels are separate objects, so changing the caption of one does
            ' not change the other.
            FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The "<<" and ">>" buttons come as a pair, as do the expanded and collapsed labels.
            ' Every button in this constructor is created with Height 29.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' The ampersands in "&Filter" and "C&lear" mark different letters (F and L). The
            ' export buttons below mark A and K, so the marked letters do not repeat across these
            ' four buttons.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Built with an empty caption and a yellow ARGB colour (255, 247, 91), unlike the
            ' Color.Yellow used by the subtitle. It gets the smallest font size of the filter
            ' panel labels.
            Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' Gives DesignPermissionType.Disable to the two filter-panel titles and the validation
            ' label. Each filter control and filter label below gets the same setting. The header
            ' labels and panel buttons are left unset here.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Disable
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Disable
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Disable

            '****************************************************************************
            ' Define the layout
            '****************************************************************************
            AssetStorageTab = New Tab() With {.Name = "AssetStorage", .Caption = "Asset Storage Data"}
            ' Both tabs, both export buttons and both grids carry the same "Asset Storage"
            ' security group, so a change of group name has to be made in every one of these
            ' places.
            AssetStorageTab.ControlPermissions.SecurityGroup = "Asset Storage"
            AssetStorage_SummaryTab = New Tab() With {.Name = "AssetStorage_Summary", .Caption = "Stock Cage Storage Summary Data"}
            AssetStorage_SummaryTab.ControlPermissions.SecurityGroup = "Asset Storage"

            ' The Name values "ExportAssetStorage" and "ExportAssetStorage_Summary" follow the tab
            ' names with an "Export" prefix. IsDataAction is False on both.
            ExportAssetStorageButton = New Button() With {.Caption = "Export &Asset Storage to CSV", .Name = "ExportAssetStorage", .Height = 29, .IsDataAction = False}
            ExportAssetStorageButton.ControlPermissions.SecurityGroup = "Asset Storage"


            ExportAssetStorage_SummaryButton = New Button() With {.Caption = "Export Stoc&k Cage Storage to CSV", .Name = "ExportAssetStorage_Summary", .Height = 29, .IsDataAction = False}
            ExportAssetStorage_SummaryButton.ControlPermissions.SecurityGroup = "Asset Storage"

            ' MinValue and MaxValue are given as text in the same day-first order as FormatString.
            ' How they are turned into dates depends on the DatePicker type.
            FromDateFilterDatePicker = New DatePicker() With {.Name = "FromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Disable
            FromDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Date: *"}
            FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable

            ' Mirrors the From picker line for line. If the format or limits of one picker change,
            ' the other needs the same change to stay consistent.
            ToDateFilterDatePicker = New DatePicker() With {.Name = "ToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Disable
            ToDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Date: *"}
            ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable


            ' The Name repeats the property name, as with every filter control here. This is the
            ' one combo box among the filters with IsRequired = True.
            ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
            ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable
            ' Created with only Name, IsFilter and Height. Without IsRequired, the label text
            ' "Asset Type:" has no asterisk.
            AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
            AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable
            ' Set up like the asset type combo. Its label caption is "Model:", matching the
            ' "Model" column header in both grids.
            AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
            AssetModelIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable

            '****************************************************************************
            ' AssetStorageGrid Columns
            '****************************************************************************
            AssetStorageGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only system column pinned Left and given a number (21) in the fourth argument.
            ' All other system columns leave that argument as Nothing.
            AssetStorageGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns are keyed by constants from AssetStorage_List.Fields, not by literals.
            ' Renaming a field there flows into this key without an edit here.
            AssetStorageGrid_Columns.AssetID = New GridColumn(AssetStorage_List.Fields.ASSETID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.AssetModelID = New GridColumn(AssetStorage_List.Fields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.AssetTypeID = New GridColumn(AssetStorage_List.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.ConsignmentClientID = New GridColumn(AssetStorage_List.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.SalesOrderLineID = New GridColumn(AssetStorage_List.Fields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each column here passes a number in either the fourth argument (60, 140, 29, 5, 21)
            ' or the eleventh (25, 50, 75, 152), never both. New columns should follow that split.
            AssetStorageGrid_Columns.AssetSerialNo = New GridColumn(AssetStorage_List.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.HandlingUnitStockLocationName = New GridColumn(AssetStorage_List.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits each header into two lines. The "&" inside "Ref & Layer" is part
            ' of the header string itself.
            AssetStorageGrid_Columns.StockLayerStockLocationFullName = New GridColumn(AssetStorage_List.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Current Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Keyed by its literal name and typed Separator, with 5 in the fourth argument and no
            ' caption or group.
            AssetStorageGrid_Columns.PostSeparator107143 = New GridColumn("PostSeparator107143", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.ServiceContractName = New GridColumn(AssetStorage_List.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.AssetStatusName = New GridColumn(AssetStorage_List.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.CriticalFailureCategoryName = New GridColumn(AssetStorage_List.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.AssetTypeName = New GridColumn(AssetStorage_List.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.AssetModelName = New GridColumn(AssetStorage_List.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.PostSeparator107131 = New GridColumn("PostSeparator107131", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorageGrid_Columns.ConsignmentClientName = New GridColumn(AssetStorage_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Number column aligned MiddleLeft, while StorageDayCount is aligned MiddleRight.
            ' Read as .NET numeric formats, "################0" prints at least one digit with no
            ' grouping or decimals, and "d0" writes a plain integer, so 507 shows as 507.
            AssetStorageGrid_Columns.SalesOrderNo = New GridColumn(AssetStorage_List.Fields.SALESORDERNO, ColumnType.Number, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Both format arguments are "dd MMM yyyy HH:mm". Read as a .NET date pattern, that
            ' gives a two-digit day, an abbreviated month name, a four-digit year and a 24-hour
            ' time.
            AssetStorageGrid_Columns.CheckedInDateTime = New GridColumn(AssetStorage_List.Fields.CHECKEDINDATETIME, ColumnType.Text, "Checked In" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            AssetStorageGrid_Columns.PostSeparator107136 = New GridColumn("PostSeparator107136", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ColumnSummaryType.Sum is paired with "################0" in the summary-format
            ' position. By .NET rules, a zero total still prints as 0 because the final 0
            ' placeholder forces one digit.
            AssetStorageGrid_Columns.StorageDayCount = New GridColumn(AssetStorage_List.Fields.STORAGEDAYCOUNT, ColumnType.Number, "Days in" & vbCrLf & "Storage", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Differs from every other column in five ways: it is a Button type, its caption is
            ' ">>", it is pinned Right, it has PermissionType.Disable, and it is the only one with
            ' True in the seventh argument. Its group is "Assets" rather than "Asset Storage".
            AssetStorageGrid_Columns.EditAssetButton = New GridColumn("ASSETSTORAGEGRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Disable, True, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid receives the structure's type together with the SALESORDERLINEID field,
            ' which is also declared above as a hidden column. Because the type is passed, all
            ' column assignments above must finish before this call.
            AssetStorageGrid = New Grid(
                "AssetStorageGrid",
                GetType(AssetStorageGrid_Columns),
                AssetStorage_List.Fields.SALESORDERLINEID,
                PermissionType.Disable, False, False, False, False, False, False, "Asset Storage", False, Nothing, Nothing, Nothing, False, False)

            '****************************************************************************
            ' AssetStorage_SummaryGrid Columns
            '****************************************************************************
            AssetStorage_SummaryGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.AssetModelID = New GridColumn(AssetStorage_SummaryList.Fields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.AssetTypeID = New GridColumn(AssetStorage_SummaryList.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.ConsignmentClientID = New GridColumn(AssetStorage_SummaryList.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.StockCageStockLocationID = New GridColumn(AssetStorage_SummaryList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the detail grid's HandlingUnitStockLocationName, this column is pinned Left,
            ' as are the stock cage name column and separator after it.
            AssetStorage_SummaryGrid_Columns.HandlingUnitStockLocationName = New GridColumn(AssetStorage_SummaryList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.StockCageStockLocationName = New GridColumn(AssetStorage_SummaryList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, "Stock" & vbCrLf & "Cage", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only separator pinned Left. It closes the pinned block of handling unit and
            ' stock cage columns.
            AssetStorage_SummaryGrid_Columns.PostSeparator107345 = New GridColumn("PostSeparator107345", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.ServiceContractName = New GridColumn(AssetStorage_SummaryList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header "Asset Status" stays on one line here, while the detail grid splits the
            ' same header with vbCrLf.
            AssetStorage_SummaryGrid_Columns.AssetStatusName = New GridColumn(AssetStorage_SummaryList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.CriticalFailureCategoryName = New GridColumn(AssetStorage_SummaryList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.AssetTypeName = New GridColumn(AssetStorage_SummaryList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.AssetModelName = New GridColumn(AssetStorage_SummaryList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AssetStorage_SummaryGrid_Columns.ConsignmentClientName = New GridColumn(AssetStorage_SummaryList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Storage", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Number column with Sum and the same format pair as StorageDayCount. By .NET rules,
            ' a total of 1234 prints as 1234 with no separator.
            AssetStorage_SummaryGrid_Columns.TotalAssetCount = New GridColumn(AssetStorage_SummaryList.Fields.TOTALASSETCOUNT, ColumnType.Number, "Number of Assets" & vbCrLf & "In Storage", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Configured exactly like TotalAssetCount apart from its source field and caption.
            AssetStorage_SummaryGrid_Columns.TotalStorageDayCount = New GridColumn(AssetStorage_SummaryList.Fields.TOTALSTORAGEDAYCOUNT, ColumnType.Number, "Asset Days" & vbCrLf & "In Storage", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            ' Keyed by STOCKCAGESTOCKLOCATIONID, whose hidden column was filled above. The other
            ' arguments match the detail grid's argument for argument.
            AssetStorage_SummaryGrid = New Grid(
                "AssetStorage_SummaryGrid",
                GetType(AssetStorage_SummaryGrid_Columns),
                AssetStorage_SummaryList.Fields.STOCKCAGESTOCKLOCATIONID,
                PermissionType.Disable, False, False, False, False, False, False, "Asset Storage", False, Nothing, Nothing, Nothing, False, False)


            ' The list order puts the detail tab first. The second argument equals
            ' AssetStorageTab.Name.
            Tabs = New TabStrip(New List(Of Tab) From {
     AssetStorageTab, AssetStorage_SummaryTab}, "AssetStorage")
            ' Called after the strip exists and with _cfg, which the first step of the constructor
            ' stored. Moving that assignment below this line would pass Nothing.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class
End Namespace
