' Builds every control the stock analysis list screen exposes, all in the constructor: header
' labels, filter-panel buttons and labels, nine filter inputs with their captions, one grid tab
' with an Excel export button, the grid's column definitions and the grid itself. Nothing is laid
' out, loaded or bound here; other code reads the public properties. The column definitions are
' shared properties of the nested Grid_Columns structure, so each constructor call overwrites them
' for every instance. Order matters: the flag columns must exist before the drop-down menu items
' that take them, and every column is assigned before the Grid is built from
' GetType(Grid_Columns).
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports Security = RalnoRo.WinForms.Security

Namespace StockLocation_StockAnalysis.List
    ''' <summary>
    ''' Holds each control as a property that is set once in the constructor. The controls belong to
    ''' this instance, but the column definitions go into the shared Grid_Columns structure and so
    ''' are common to all instances.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Configuration handed to the constructor; in the code here it is read once, when the tab
        ''' strip's custom key handlers are attached at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The title has a fixed caption and the subtitle is created without one. The user-info
        ''' label's caption is built once from the current user, so it does not follow later changes
        ''' to that user unless something reassigns it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The two Filters labels are identical except that the collapsed one has vertical text
        ''' orientation. The collapse and expand buttons carry &lt;&lt; and &gt;&gt; captions.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Created with an empty caption. It and the two Filters labels are the only filter-panel
        ''' controls given Full design permission; the four filter-panel buttons are not.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Set to the fixed value 5858 in the constructor; because the property is nullable and
        ''' writable, callers can replace or clear it afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' Strip holding GridTab as its only tab; it is the last thing the constructor builds.
        ''' </summary>
        Public Property Tabs As TabStrip
        ''' <summary>
        ''' GridTab is placed in the Warehouse Reports security group. This is the same group string
        ''' used by the export button, the grid and every captioned column.
        ''' </summary>
        Public Property GridTab As Tab

        ''' <summary>
        ''' Not assigned by the constructor, so it is Nothing until a caller sets it.
        ''' </summary>
        Public Property Report_TabReport As GALROREN.Common.Reports.StockLocation_StockAnalysis.Excel.Report
        ''' <summary>
        ''' Created with IsDataAction set to False and placed in the Warehouse Reports security
        ''' group, alongside GridTab.
        ''' </summary>
        Public Property ExportToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Each filter input is paired with a label property suffixed _Label. Every input gets
        ''' IsFilter = True, height 23 and a Name equal to its property name. Every label gets
        ''' IsFilterLabel = True, and all eighteen controls get Full design permission.
        ''' </summary>
        Public Property StockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The four combo boxes are created without items; nothing in this class fills them.
        ''' </summary>
        Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ParentStockLocationStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ParentStockLocationStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The four check boxes carry the same names as four flag columns in the grid:
        ''' HasMixedStatus, HasAsset, IsAllDestructionApproved and IsAllDispatchApproved.
        ''' </summary>
        Public Property HasMixedStatusFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property HasMixedStatusFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HasAssetFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property HasAssetFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAllDestructionApprovedFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsAllDestructionApprovedFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAllDispatchApprovedFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsAllDispatchApprovedFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Assigned after every Grid_Columns entry, so each shared column property is already set
        ''' when the Grid is constructed.
        ''' </summary>
        Public Property Grid As Grids.Grid


        ''' <summary>
        ''' Creates controls in a fixed order: header and filter-panel controls, then the tab and
        ''' export button, filter inputs, column definitions, drop-down menu items, the grid and
        ''' finally the tab strip. A second call creates fresh instance controls but replaces the
        ''' shared column definitions for every instance.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            Me.AppScreenID = 5858
            ' Stored before anything else runs because the last statement passes it to the tab
            ' strip's key handlers.
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Stock Analysis"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The caption is joined as display name, a spaced dash, then role. A user with display
            ' name A and role B gets "A - B". AutoSize is turned off and the alignment is
            ' TopRight, so the label keeps its own size and the text sits in that corner.
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            Me.FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
            Me.FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

            ' All four filter-panel buttons are 29 high, as is the export button created further
            ' down.
            Me.FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' The ampersand before a letter follows the WinForms access-key convention: Filter
            ' marks F, Clear marks L, and the export button below marks P.
            Me.FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            Me.Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only these three filter-panel labels get Full design permission here; the header
            ' labels and filter-panel buttons keep whatever their controls default to.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' The Name "Grid" matches the string passed with this tab to the TabStrip at the end
            ' of the constructor, so renaming one means renaming the other.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Stock Analysis"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Warehouse Reports"

            Me.ExportToExcelButton = New Buttons.Button() With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
            Me.ExportToExcelButton.ControlPermissions.SecurityGroup = "Warehouse Reports"

            ' Its label reads "Stock Item Ref:", matching the "Stock Item" heading of the
            ' StockLocationName column, so the wording users see differs from the field name.
            Me.StockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            Me.StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.StockLocationNameFilterTextBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Ref:"}
            Me.StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.AssetTypeIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.LocationIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
            Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.ParentStockLocationStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ParentStockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            ' The same "Warehouse Stock Location" wording is used, over two lines, for the
            ' ParentStockLocationStockLocationName column heading.
            Me.ParentStockLocationStockLocationIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Warehouse Stock Location:"}
            Me.ParentStockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.ConsignmentClientIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
            Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.HasMixedStatusFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasMixedStatusFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.HasMixedStatusFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.HasMixedStatusFilterCheckBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Status Only?:"}
            Me.HasMixedStatusFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.HasAssetFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasAssetFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.HasAssetFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.HasAssetFilterCheckBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Contains Assets?:"}
            Me.HasAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.IsAllDestructionApprovedFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAllDestructionApprovedFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsAllDestructionApprovedFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            ' On the DEMO instance only, this one filter check box also gets a ReadOnly
            ' app-instance permission; on other instances the constructor leaves that permission
            ' unset.
            If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.DEMO Then
                Me.IsAllDestructionApprovedFilterCheckBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.ReadOnly
            End If
            Me.IsAllDestructionApprovedFilterCheckBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "100% Destruction Approved?:"}
            Me.IsAllDestructionApprovedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.IsAllDispatchApprovedFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAllDispatchApprovedFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsAllDispatchApprovedFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Me.IsAllDispatchApprovedFilterCheckBox_Label = New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "100% Dispatch Approved?:"}
            Me.IsAllDispatchApprovedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' GridColumn takes its arguments by position, so inserting, removing or reordering one
            ' shifts the meaning of every later value. These six columns are named by literal
            ' strings rather than by field constants. All six are Text with no caption and
            ' PermissionType None.
            Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other five by being pinned left and passing 21 in the fourth slot,
            ' the slot where later columns pass values such as 60, 90 or 100.
            Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here to IsStockCage, each column is bound to a CalcStockLocation_StockAnalysis
            ' field constant, IDs as Numeric and flags as CheckBox. Like the six above, they have
            ' no caption, PermissionType None and no security group, unlike the captioned columns
            ' that start at StockLocationName.
            Grid_Columns.AssetTypeID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ASSETTYPEID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CalcStockLocationStockAnalysisID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.CALCSTOCKLOCATIONSTOCKANALYSISID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.CONSIGNMENTCLIENTID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasAsset = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.HASASSET, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsAllDestructionApproved = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISALLDESTRUCTIONAPPROVED, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsAllDispatchApproved = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISALLDISPATCHAPPROVED, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsHandlingUnit, IsStockCage, IsOnOpenStocktake and IsNotOnOpenStocktake are passed
            ' to the drop-down menu items built below. They must be created first; if they were
            ' created later, those items would receive Nothing.
            Grid_Columns.IsHandlingUnit = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISHANDLINGUNIT, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotOnOpenStocktake = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISNOTONOPENSTOCKTAKE, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsOnOpenStocktake = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISONOPENSTOCKTAKE, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsStockCage = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ISSTOCKCAGE, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LastOpenStocktakeID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.LASTOPENSTOCKTAKEID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.LOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ParentStockLocationStockLocationID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.PARENTSTOCKLOCATIONSTOCKLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationID = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.STOCKLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here on, every captioned column is ReadOnly and carries the Warehouse Reports
            ' group. The name and reference columns pass a number in the eleventh slot and Nothing
            ' in the fourth. The count, percent, flag and date columns do the reverse.
            Grid_Columns.StockLocationName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.STOCKLOCATIONNAME, Grids.ColumnType.Text, "Stock Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ASSETTYPENAME, Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.LOCATIONNAME, Grids.ColumnType.Text, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the heading over two lines; the other two-part headings below are
            ' built the same way.
            Grid_Columns.ParentStockLocationStockLocationName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.PARENTSTOCKLOCATIONSTOCKLOCATIONNAME, Grids.ColumnType.Text, "Warehouse" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.CONSIGNMENTCLIENTNAME, Grids.ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with a Sum summary. It passes n0 in that summary slot and in both
            ' later format slots. n0 is the .NET standard numeric format with group separators and
            ' no decimals, so a total of 12345 shows as 12,345 under an English culture.
            Grid_Columns.AssetCount = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ASSETCOUNT, Grids.ColumnType.Numeric, "No of Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' p2 is the .NET percent format, which multiplies by 100 and keeps two decimals. If
            ' the grid applies it as a .NET format, a stored 0.5 displays as 50.00 % (spacing
            ' varies by culture), so a half must arrive as 0.5, not 50. None of the percent
            ' columns has a summary.
            Grid_Columns.DestructionApprovedPercent = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.DESTRUCTIONAPPROVEDPERCENT, Grids.ColumnType.Numeric, "Destruction" & vbCrLf & "Approved %", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            ' On DEMO only, DestructionApprovedPercent and ProcessingCompletePercent get an
            ' app-instance permission of None. DispatchApprovedPercent and OtherStatusPercent are
            ' not adjusted this way on any instance.
            If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.DEMO Then
                Grid_Columns.DestructionApprovedPercent.ControlPermissions.AppInstancePermissionType = Security.PermissionType.None
            End If
            Grid_Columns.DispatchApprovedPercent = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.DISPATCHAPPROVEDPERCENT, Grids.ColumnType.Numeric, "Dispatch" & vbCrLf & "Approved %", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            Grid_Columns.ProcessingCompletePercent = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.PROCESSINGCOMPLETEPERCENT, Grids.ColumnType.Numeric, "Processing" & vbCrLf & "Complete %", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.DEMO Then
                Grid_Columns.ProcessingCompletePercent.ControlPermissions.AppInstancePermissionType = Security.PermissionType.None
            End If
            Grid_Columns.OtherStatusPercent = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.OTHERSTATUSPERCENT, Grids.ColumnType.Numeric, "Other" & vbCrLf & "Status %", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            Grid_Columns.AssetStatusName = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.ASSETSTATUSNAME, Grids.ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only captioned CheckBox column, and one of two centred columns along with the
            ' date column below.
            Grid_Columns.HasMixedStatus = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.HASMIXEDSTATUS, Grids.ColumnType.CheckBox, "Mixed Status?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Typed as Text but given the custom date pattern dd MMM yyyy in both format slots: a
            ' two-digit day, an abbreviated month name and a four-digit year.
            Grid_Columns.CompositeLastProcessedDate = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.COMPOSITELASTPROCESSEDDATE, Grids.ColumnType.Text, "Last Asset" & vbCrLf & "Processed Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.LastOpenStocktakeRef = New Grids.GridColumn(Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.LASTOPENSTOCKTAKEREF, Grids.ColumnType.Text, "On Open" & vbCrLf & "Stocktake Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Warehouse Reports", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Each menu item passes the string GridDropdownButton, which is the name given to the
            ' drop-down column below. As its last argument, each item takes one flag column: stock
            ' cage takes IsStockCage, handling unit takes IsHandlingUnit, open stocktake takes
            ' IsOnOpenStocktake, and add to stocktake takes IsNotOnOpenStocktake. The two
            ' stocktake items share the Stocktake string, and the handling-unit and
            ' add-to-stocktake items pass True in the seventh slot where the other two pass False.
            Dim stockCageMenuItem As New Grids.DropDownButtonMenuItem("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", "Stock Cage >>", Nothing, "GridDropdownButton", "Stock Cages", False, False, Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsStockCage)
            Dim handlingUnitMenuItem As New Grids.DropDownButtonMenuItem("GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", "Handling Unit >>", Nothing, "GridDropdownButton", "Handling Units", False, True, Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsHandlingUnit)
            Dim openStocktakeMenuItem As New Grids.DropDownButtonMenuItem("GRID_EDITSTOCKTAKEBUTTON", "Open Stocktake >>", Nothing, "GridDropdownButton", "Stocktake", False, False, Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsOnOpenStocktake)
            Dim addToStocktakeMenuItem As New Grids.DropDownButtonMenuItem("GRID_ADDSTOCKTAKESTOCKLOCATION_STOCKCAGEBUTTON", "Add to Re-Sort Stocktake >>", Nothing, "GridDropdownButton", "Stocktake", False, True, Grids.DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotOnOpenStocktake)
            ' Pinned right with Full permission, and placed in the Universal Full Access group
            ' rather than Warehouse Reports. It receives the four menu items as a list in the
            ' order stock cage, handling unit, open stocktake, add to stocktake.
            Grid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of Grids.DropDownButtonMenuItem) From {stockCageMenuItem, handlingUnitMenuItem, openStocktakeMenuItem, addToStocktakeMenuItem}, Nothing, Nothing, Nothing)

            ' Built from the Grid_Columns type rather than from column instances, with Full
            ' permission and the Warehouse Reports group. It is given the analysis ID field
            ' constant, the same constant the CalcStockLocationStockAnalysisID column is bound to.
            Me.Grid = New Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.CalcStockLocation_StockAnalysis.Fields.CALCSTOCKLOCATIONSTOCKANALYSISID, Security.PermissionType.Full, False, False, False, False, False, False, "Warehouse Reports", False, Nothing, Nothing, Nothing, False, False)

            ' The tab array holds only GridTab, and "Grid" matches GridTab's Name. Key handlers
            ' are attached only after the strip exists, using the configuration stored at the top
            ' of the constructor.
            Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {Me.GridTab}), "Grid")
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Shared properties, so one set of column objects serves every Fields instance. Each
        ''' constructor call replaces them all, while menu items built by an earlier call keep the
        ''' column objects they were given. As a Friend structure, it is reachable only inside this
        ''' assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn
            Public Shared Property AssetTypeID As Grids.GridColumn
            Public Shared Property CalcStockLocationStockAnalysisID As Grids.GridColumn
            Public Shared Property ConsignmentClientID As Grids.GridColumn
            Public Shared Property HasAsset As Grids.GridColumn
            Public Shared Property IsAllDestructionApproved As Grids.GridColumn
            Public Shared Property IsAllDispatchApproved As Grids.GridColumn
            Public Shared Property IsHandlingUnit As Grids.GridColumn
            Public Shared Property IsNotOnOpenStocktake As Grids.GridColumn
            Public Shared Property IsOnOpenStocktake As Grids.GridColumn
            Public Shared Property IsStockCage As Grids.GridColumn
            Public Shared Property LastOpenStocktakeID As Grids.GridColumn
            Public Shared Property LocationID As Grids.GridColumn
            Public Shared Property ParentStockLocationStockLocationID As Grids.GridColumn
            Public Shared Property StockLocationID As Grids.GridColumn
            Public Shared Property StockLocationName As Grids.GridColumn
            Public Shared Property AssetTypeName As Grids.GridColumn
            Public Shared Property LocationName As Grids.GridColumn
            Public Shared Property ParentStockLocationStockLocationName As Grids.GridColumn
            Public Shared Property ConsignmentClientName As Grids.GridColumn
            Public Shared Property AssetCount As Grids.GridColumn
            Public Shared Property DestructionApprovedPercent As Grids.GridColumn
            Public Shared Property DispatchApprovedPercent As Grids.GridColumn
            Public Shared Property ProcessingCompletePercent As Grids.GridColumn
            Public Shared Property OtherStatusPercent As Grids.GridColumn
            Public Shared Property AssetStatusName As Grids.GridColumn
            Public Shared Property HasMixedStatus As Grids.GridColumn
            Public Shared Property CompositeLastProcessedDate As Grids.GridColumn
            Public Shared Property LastOpenStocktakeRef As Grids.GridColumn

            ''' <summary>
            ''' Declared apart from the data columns; its name string is the one every drop-down
            ''' menu item passes as its fourth argument.
            ''' </summary>
            Public Shared Property GridDropdownButton As Grids.GridColumn
        End Structure

    End Class
End Namespace
