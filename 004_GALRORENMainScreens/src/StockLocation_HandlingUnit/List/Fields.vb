' Builds, in one constructor, every control a handling-unit list screen uses: header labels, a
' collapsible filter panel with its filter inputs, two action buttons, a single grid tab, and the
' grid with its column definitions. The class handles no events and loads no data. It only creates
' objects and exposes them as public properties for the IFields contract. Column definitions are
' shared properties of the nested Grid_Columns structure, and all of them are assigned before the
' Grid is built from that structure's type. The tab strip is created before its key handlers are
' attached. Data column names come from the ListFields alias to the data-access list field
' constants, not from literals repeated here.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ListFields = GALROREN.Common.DAL.Silos.StockLocation_HandlingUnitList.Fields

Namespace StockLocation_HandlingUnit.List
''' <summary>
''' Each property is assigned in the constructor (AppScreenID by its initializer) and can still be
''' replaced through its public setter. A Fields instance holds no other logic.
''' </summary>
Public Class Fields : Implements IFields

  ''' <summary>
  ''' Kept only to pass to Tabs.UseCustomKeyHandlers at the end of the constructor. ReadOnly fixes
  ''' it for the life of the instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' These are created with fixed fonts and colours. Only the title and user-info labels get a
  ''' caption here; the subtitle has none.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label
  Public Property HeaderPanelSubTitleLabel As Label
  Public Property HeaderPanelUserInfoLabel As Label

  ''' <summary>
  ''' The expand and collapse buttons and the two "Filters" labels come in pairs, one for the
  ''' expanded state and one for the collapsed state. The collapsed label's text is set vertical.
  ''' </summary>
  Public Property FilterPanelClearButton As Button
  Public Property FilterPanelFilterButton As Button
  Public Property FilterPanelExpandedFilterLabel As Label
  Public Property FilterPanelCollapsedFilterLabel As Label
  Public Property FilterPanelCollapseButton As Button
  Public Property FilterPanelExpandButton As Button
  Public Property Filter_ValidationLabel As Label
  ''' <summary>
  ''' Nullable and pre-set by its initializer, which runs before the constructor body, so the value
  ''' is in place although the constructor never touches it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 5558

  ''' <summary>
  ''' Holds one tab, GridTab. It is the last control created in the constructor.
  ''' </summary>
  Public Property Tabs As TabStrip
  Public Property GridTab As Tab

  ''' <summary>
  ''' Both buttons are created with the same security group as the grid tab.
  ''' </summary>
  Public Property AddStockLocation_HandlingUnitButton As Button
  Public Property ExportReportButton As Button

  ''' <summary>
  ''' Filter inputs come in control/label pairs. Each control's Name string equals its property
  ''' name, each control is flagged IsFilter, each label IsFilterLabel, and all of them are marked
  ''' DoNotRestrictUsage.
  ''' </summary>
  Public Property StockLocationNameFilterTextBox As NonMaskedTextBox
  Public Property StockLocationNameFilterTextBox_Label As Label
  Public Property LocationIDFilterComboBox As ComboBox
  Public Property LocationIDFilterComboBox_Label As Label

  Public Property ParentStockLocationIDFilterComboBox As ComboBox
  Public Property ParentStockLocationIDFilterComboBox_Label As Label

  Public Property IsInternalFilterCheckBox As CheckBox
  Public Property IsInternalFilterCheckBox_Label As Label

  Public Property ConsignmentClientIDFilterComboBox As ComboBox
  Public Property ConsignmentClientIDFilterComboBox_Label As Label

  Public Property IsActiveFilterCheckBox As CheckBox
  Public Property IsActiveFilterCheckBox_Label As Label

  ''' <summary>
  ''' Only a holder of shared column definitions: it is never instantiated, and the Grid receives
  ''' its Type. Because the properties are Shared, every Fields instance writes to the same slots,
  ''' so constructing a second Fields replaces the columns seen through the first. Friend limits it
  ''' to this assembly.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property ConsignmentClientID As GridColumn
    Public Shared Property LocationID As GridColumn
    Public Shared Property ParentStockLocationID As GridColumn
    Public Shared Property StockLocationID As GridColumn
    Public Shared Property StockLocationName As GridColumn
    Public Shared Property LocationName As GridColumn
    Public Shared Property ParentStockLocationName As GridColumn
    Public Shared Property StockCageCount As GridColumn
    Public Shared Property AssetCount As GridColumn
    Public Shared Property IsActive As GridColumn
    Public Shared Property PostSeparator124157 As GridColumn
    Public Shared Property IsInternal As GridColumn
    Public Shared Property ConsignmentClientName As GridColumn
    Public Shared Property PreSeparator124154 As GridColumn
    Public Shared Property AddedText As GridColumn
    Public Shared Property EditStockLocation_HandlingUnitButton As GridColumn
    Public Shared Property GridDropdownButton As GridColumn
  End Structure
  ''' <summary>
  ''' Assigned after every Grid_Columns property has been set and after the dropdown menu items
  ''' exist.
  ''' </summary>
  Public Property Grid As Grid


  ''' <summary>
  ''' Setup runs in a fixed order: header and filter-panel controls, tab and buttons, filter inputs,
  ''' hidden then visible grid columns, dropdown menu items, the Grid, and finally the tab strip and
  ''' its key handlers. The last steps depend on that order, since Tabs is Nothing until it is
  ''' created.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration


    HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Handling Units"}
    HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
    ' The caption is concatenated once from the current user's display name and role. It therefore
    ' shows the values at construction time and does not follow a later change of user.
    HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
    FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
    FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
    FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
    ' The ampersand in each caption follows the WinForms mnemonic convention, marking F for Filter
    ' and L for Clear.
    FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
    FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
    ' With three arguments, FromArgb builds an opaque colour from red, green and blue values.
    Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

    ' Only these three panel labels get a permission setting. The panel buttons and header labels
    ' are left without one in this class.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    ' The tab's Name "Grid" is the same string passed to the TabStrip as its second argument. Its
    ' SecurityGroup matches the one given to the buttons, the visible columns and the Grid.
    GridTab = New Tab With {.Name = "Grid", .Caption = "Handling Units"}
    GridTab.ControlPermissions.SecurityGroup = "Handling Units"

    ' The two buttons share a security group but differ in IsDataAction: True for the batch add,
    ' False for the export. Their Name strings drop the "Button" suffix that the property names
    ' carry.
    AddStockLocation_HandlingUnitButton = New Button With {.Caption = "B&atch Add Handling Units", .Name = "AddStockLocation_HandlingUnit", .Height = 29, .IsDataAction = True}
    AddStockLocation_HandlingUnitButton.ControlPermissions.SecurityGroup = "Handling Units"
    ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
    ExportReportButton.ControlPermissions.SecurityGroup = "Handling Units"

    StockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
    StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    StockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit Ref:"}
    StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
    LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
    LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    ' The label reads "Stock Location:", the same words used in the caption of the
    ' ParentStockLocationName grid column.
    ParentStockLocationIDFilterComboBox = New ComboBox With {.Name = "ParentStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
    ParentStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    ParentStockLocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Location:"}
    ParentStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    IsInternalFilterCheckBox = New CheckBox With {.Name = "IsInternalFilterCheckBox", .IsFilter = True, .Height = 23}
    IsInternalFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    IsInternalFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Internal Use Only?:"}
    IsInternalFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
    ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
    ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
    IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage
    IsActiveFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
    IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage

    ' The six COLUMN_* entries use literal names rather than ListFields constants and are all
    ' AlwaysHidden. Their arguments are identical except for COLUMN_ERRORBUTTON.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Unlike its five siblings, this column passes 21 in the fourth position and uses
    ' PinnedColumnPosition.Left.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The four ID columns use ListFields constants and ColumnType.Integer and are AlwaysHidden.
    ' Each has a matching Text name column further down (ConsignmentClientName, LocationName,
    ' ParentStockLocationName, StockLocationName).
    Grid_Columns.ConsignmentClientID = New GridColumn(ListFields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LocationID = New GridColumn(ListFields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ParentStockLocationID = New GridColumn(ListFields.PARENTSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.StockLocationID = New GridColumn(ListFields.STOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Visible columns switch to RestrictUsage and the "Handling Units" group. The text columns
    ' pass Nothing in the fourth position and a number (75, 50 or 25) in the eleventh.
    Grid_Columns.StockLocationName = New GridColumn(ListFields.STOCKLOCATIONNAME, ColumnType.Text, "Handling Unit Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LocationName = New GridColumn(ListFields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' ControlChars.NewLine splits the header caption over two lines, "Stock" above "Location". The
    ' count, internal and client captions use the same technique.
    Grid_Columns.ParentStockLocationName = New GridColumn(ListFields.PARENTSTOCKLOCATIONNAME, ColumnType.Text, "Stock" & ControlChars.NewLine & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Both count columns request ColumnSummaryType.Sum, align right and pass "n0" in three format
    ' positions. The .NET n0 format groups thousands and drops decimals, so a sum of 12345 shows
    ' as 12,345 in a culture that uses commas.
    Grid_Columns.StockCageCount = New GridColumn(ListFields.STOCKCAGECOUNT, ColumnType.Integer, "No of" & ControlChars.NewLine & "Stock Cages", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
    Grid_Columns.AssetCount = New GridColumn(ListFields.ASSETCOUNT, ColumnType.Integer, "No of" & ControlChars.NewLine & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
    ' The two Boolean columns pass 60 in the fourth position, like the count columns, and centre
    ' their content.
    Grid_Columns.IsActive = New GridColumn(ListFields.ISACTIVE, ColumnType.Boolean, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Separator columns use a literal name, ColumnType.Separator and 5 in the fourth position. In
    ' the structure's declaration order, this one follows IsActive and the other precedes
    ' AddedText.
    Grid_Columns.PostSeparator124157 = New GridColumn("PostSeparator124157", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsInternal = New GridColumn(ListFields.ISINTERNAL, ColumnType.Boolean, "Internal" & ControlChars.NewLine & "Use Only?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ConsignmentClientName = New GridColumn(ListFields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & ControlChars.NewLine & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.PreSeparator124154 = New GridColumn("PreSeparator124154", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.AddedText = New GridColumn(ListFields.ADDEDTEXT, ColumnType.Text, "Created By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.RestrictUsage, False, False, False, False, 25, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' This is the only column passing True in the seventh position. It is pinned right and
    ' unrestricted, and its name uses the same GRID_ prefix as the dropdown items below.
    Grid_Columns.EditStockLocation_HandlingUnitButton = New GridColumn("GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", ColumnType.EditButton, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage, True, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


    ' Each menu item gives "GridDropdownButton" as its fourth argument, the same string as the
    ' dropdown column's name. That link is by text only, so nothing checks it at compile time.
    Dim printLabel = New DropDownButtonMenuItem("GRID_PRINTLABELBUTTON", "Print Label", Nothing, "GridDropdownButton", "Handling Units", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
    ' The Move item has its own security group, "Stock Location Move". It is the one of the two
    ' items that passes True in the seventh position.
    Dim editStockLocation_MoveButton = New DropDownButtonMenuItem("GRID_EDITSTOCKLOCATION_MOVEBUTTON", "Move >>", Nothing, "GridDropdownButton", "Stock Location Move", False, True, DropDownButtonMenuItemType.Standard, Nothing, Nothing)

    ' The two items are created first because this column receives them as a list in its
    ' twenty-second argument. As locals, they are reachable afterwards only through the column.
    ' Its security group, "Universal Full Access", differs from the "Handling Units" used by every
    ' other column that sets one.
    Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {printLabel, editStockLocation_MoveButton}, Nothing, Nothing, Nothing)


    ' Grid receives the Grid_Columns type rather than column instances, so it sees whatever the
    ' shared properties hold at this moment, and all of them are assigned above. The third
    ' argument, ListFields.STOCKLOCATIONID, is the name of the hidden StockLocationID column.
    Grid = New Grid("Grid", GetType(Grid_Columns), ListFields.STOCKLOCATIONID, RalnoRo.WinForms.Security.PermissionType.DoNotRestrictUsage, False, False, False, False, True, False, "Handling Units", False, Nothing, Nothing, Nothing, False, False)

    ' The strip is built from a one-element list holding GridTab. Its second argument, "Grid",
    ' equals GridTab.Name.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")



    ' This must follow the assignment of Tabs, which is Nothing before the line above. It is the
    ' only use of _cfg.
    Tabs.UseCustomKeyHandlers(_cfg)




  End Sub
End Class
End Namespace
