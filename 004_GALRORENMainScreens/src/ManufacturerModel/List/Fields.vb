' Creates, in one constructor, every control of the manufacturer-model list screen: header labels,
' filter-panel labels and buttons, one grid tab with save and cancel buttons, three filter combo
' boxes, and the grid with its column definitions. Every property stays Nothing until the
' constructor runs. Column definitions go into shared properties of the nested Grid_Columns
' structure, and they are assigned before the grid is built, because the grid receives that
' structure's type. The tab strip is built last from the finished grid tab and is then given the
' stored configuration for its key handling.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Loaders
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ManufacturerModel.List
''' <summary>
''' Holds control objects only; the constructor configures them, and no data loading or event
''' handling happens in this class.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Stored so that the tab strip can receive it once it exists; nothing else here reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Screen Fields "
    'not optional
    Property HeaderPanelTitleLabel As Label
    ''' <summary>
    ''' The subtitle starts with no caption; the constructor sets only its font and yellow color.
    ''' </summary>
    Property HeaderPanelSubTitleLabel As Label
    Property HeaderPanelUserInfoLabel As Label

    'optional
    Property FilterPanelClearButton As Button
    Property FilterPanelFilterButton As Button
    ''' <summary>
    ''' Both filter labels read Filters; the collapsed one uses vertical text orientation.
    ''' </summary>
    Property FilterPanelExpandedFilterLabel As Label
    Property FilterPanelCollapsedFilterLabel As Label
    Property FilterPanelCollapseButton As Button
    Property FilterPanelExpandButton As Button
    Property Filter_ValidationLabel As Label
#End Region

    ''' <summary>
    ''' Order matters only where one object uses another: the columns come before the grid, the grid
    ''' tab before the tab strip, and the strip before its key handlers. The other assignments don't
    ''' read each other.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

#Region " Screen Fields "
        'OPTIONAL
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Manufacturer Models"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once from the current user's display name and role joined by " - ",
        ' so a user shown as Operator with role Viewer reads "Operator - Viewer". A later change
        ' of user does not update it.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                 .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'FILTER PANEL
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand marks the access-key letter, F for Filter and L for Clear, following the
        ' WinForms mnemonic convention.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        'DESIGN
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
#End Region

#Region " Tabs "
#Region " Grid "
        'OPTIONAL
        GridTab = New Tab With {.Name = "Grid", .Caption = "Manufacturer Models"}
        ' "Data Admin" appears as a literal on the tab, the save button, the three lookup columns,
        ' the delete column and the grid. These strings must match exactly, so a rename has to
        ' touch every one of them.
        GridTab.ControlPermissions.SecurityGroup = "Data Admin"

        ' Only Cancel has an explicit Name. Both buttons are 29 high and have DefaultTabStop
        ' turned off.
        GridCancelButton = New Button With {.Name = "CancelButton",
                                            .Caption = "&Cancel",
                                            .Height = 29,
                                            .DefaultTabStop = False}

        ' IsDataAction is set only on Save, and only Save is tied to the security group.
        GridSaveButton = New Button With {.IsDataAction = True,
                                          .Caption = "&Save",
                                          .Height = 29,
                                          .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

#Region " Filter Controls "
        ' Each filter combo is named after its own property and flagged IsFilter. Its paired label
        ' carries IsFilterLabel and the caption shown beside it. All three pairs are 23 high and
        ' hidden for design.
        AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        AssetModelIDFilterComboBox = New ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        AssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        ManufacturerIDFilterComboBox = New ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
        ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ManufacturerIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
        ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
#End Region

#Region " Grid "
#Region " Columns "
        'OPTIONAL
#Region " Mandatory Columns "
        ' System columns take their names from NameOf, so each column name equals its property
        ' name, e.g. "COLUMN_ISVALID". All six are SystemColumn and Locked. The constructor takes
        ' 25 positional arguments, so a value placed in the wrong slot still compiles when the
        ' types line up.
        Grid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(Grid_Columns.COLUMN_ISVALID), ColumnType.SystemColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(Grid_Columns.COLUMN_HASCHANGED), ColumnType.SystemColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(Grid_Columns.COLUMN_ISDELETED), ColumnType.SystemColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORFLAG), ColumnType.SystemColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Only the error button column has a width, 21. It is pinned left, so it stays in view
        ' during horizontal scrolling.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORBUTTON), ColumnType.SystemColumn, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORTEXT), ColumnType.SystemColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region

#Region " Optional Columns "
        'NOT OPTIONAL
        Grid_Columns.ManufacturerModelID = New GridColumn(DAL.Silos.ManufacturerModel.Fields.MANUFACTURERMODELID, ColumnType.HiddenColumn, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The three lookup columns share one shape: ComboBoxList type, Hidden permission, True in
        ' positions nine and ten, and the Data Admin group. Positions 20 and 21 hold the lookup
        ' source's ID and name fields; for example, AssetTypeID pairs with AssetType_SimpleList's
        ' ASSETTYPEID and ASSETTYPENAME. The ManufacturerModelID column just above is hidden and
        ' locked.
        Grid_Columns.AssetTypeID = New GridColumn(DAL.Silos.ManufacturerModel.Fields.ASSETTYPEID, ColumnType.ComboBoxList, "Asset Type", Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, True, True, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelID = New GridColumn(DAL.Silos.ManufacturerModel.Fields.ASSETMODELID, ColumnType.ComboBoxList, "Model", Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, True, True, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other two lookups, the manufacturer lookup fields come from
        ' DAL.Silos.Manufacturer rather than a _SimpleList silo.
        Grid_Columns.ManufacturerID = New GridColumn(DAL.Silos.ManufacturerModel.Fields.MANUFACTURERID, ColumnType.ComboBoxList, "Manufacturer", Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, True, True, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, DAL.Silos.Manufacturer.Fields.MANUFACTURERID, DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME, Nothing, Nothing, Nothing, Nothing)
#End Region

        'NOT OPTIONAL
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteColumn, "X", 22, PinnedColumnPosition.Right, Security.PermissionType.Hidden, False, True, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        'CUSTOM
#End Region

        'NOT OPTIONAL
        Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.ManufacturerModel.Fields.MANUFACTURERMODELID, Security.PermissionType.Hidden, False, False, False, False, False, False, "Data Admin", True, Nothing, Nothing, Nothing, False, False)
        'OPTIONAL
#End Region
#End Region
#End Region

        'NOT OPTIONAL
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' The TabStrip receives the single GridTab and the string "Grid", which matches
        ' GridTab.Name. Key handlers are attached only after the strip exists, using the
        ' configuration saved at the start of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#Region " Screen and Module Properties "
    'NOT OPTIONAL
    Public Property AppScreenID As Integer? = 5523

#Region " Tabs "
    ''' <summary>
    ''' Assigned after every other control, so it is the last property to become non-Nothing.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
#End Region

#Region " Modal Window Fields "
#End Region

#Region "Workflow Properties"
#End Region

#End Region

#Region " Screen and Module Fields "

#Region " Grid Fields "
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button

#End Region
#End Region

#Region "Filter Controls"
    ''' <summary>
    ''' Each combo box is paired with a _Label property. The names mirror the grid's ID columns
    ''' AssetTypeID, AssetModelID and ManufacturerID.
    ''' </summary>
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    Public Property AssetModelIDFilterComboBox As ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Label
    Public Property ManufacturerIDFilterComboBox As ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As Label
#End Region

    ''' <summary>
    ''' Built with key field MANUFACTURERMODELID, the same field as the hidden, locked
    ''' ManufacturerModelID column. It is also given the Grid_Columns type rather than column
    ''' instances, so the shared properties set above are what it can reach.
    ''' </summary>
    Public Property Grid As Grid

#Region " Grid Columns "
    ''' <summary>
    ''' The column properties are Shared, so every Fields instance writes to the same slots.
    ''' Constructing a second screen replaces the columns the first one set. The structure itself
    ''' holds no instance state.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ManufacturerModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property ManufacturerID As GridColumn
        ''' <summary>
        ''' Named "GRID_DELETEBUTTON" rather than by NameOf. It is 22 wide with caption X and pinned
        ''' right, and it is the only column with True in the eighth position.
        ''' </summary>
        Public Shared Property DeleteButton As GridColumn
    End Structure
#End Region

End Class
End Namespace
