Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace AssetPreCheckInItem_Full.List
''' <summary>
''' Holds every control of the pre check-in list screen and builds them all in the constructor.
''' Members marked Implements are the ones IFields exposes. The filter controls and the export grid
''' are reachable only through this class.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set once in the constructor. It must be assigned before Tabs.UseCustomKeyHandlers runs at
    ''' the end of New, which reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Title label. New gives it a fixed caption, white text and the size-14 font that the two
    ''' Filters labels also use, so all three headings share one size.
    ''' </summary>
    Public Property HeaderPanelTitleLabel() As Controls.Labels.Label
    ''' <summary>
    ''' New gives this label yellow size-12 text but no Caption. Any subtitle text has to come from
    ''' code outside this constructor.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel() As Controls.Labels.Label
    ''' <summary>
    ''' New builds the caption once from the current user's display name and role, joined by " - ".
    ''' The label is right-aligned with AutoSize turned off, so its width is set by whatever lays it
    ''' out, not by the text.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As Controls.Labels.Label
    ''' <summary>
    ''' Clear and Filter buttons. Both are 29 high, like every button built here. Their captions
    ''' carry the access-key markers, so renaming a caption can move or drop the shortcut.
    ''' </summary>
    Public Property FilterPanelClearButton() As Controls.Buttons.Button
    Public Property FilterPanelFilterButton() As Controls.Buttons.Button
    ''' <summary>
    ''' Two labels with the same Filters caption. In New the only difference between them is the
    ''' vertical text orientation on the collapsed one.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel() As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel() As Controls.Labels.Label
    ''' <summary>
    ''' A pair of arrow buttons. New sets only their caption and height: no Name, security group or
    ''' permission setting.
    ''' </summary>
    Public Property FilterPanelCollapseButton() As Controls.Buttons.Button
    Public Property FilterPanelExpandButton() As Controls.Buttons.Button
    ''' <summary>
    ''' Validation label for the filter panel. It is one of the three non-filter labels given
    ''' DesignPermissionType ALLOW in New, and its text colour comes from explicit RGB values.
    ''' </summary>
    Public Property Filter_ValidationLabel() As Controls.Labels.Label
    ''' <summary>
    ''' A nullable Integer with an initializer. It already holds its value when the constructor body
    ''' starts and keeps it unless outside code sets it, possibly to Nothing. Nothing else in this
    ''' class reads it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6124
    ''' <summary>
    ''' Built last in New from a one-tab list holding GridTab, then handed _cfg through
    ''' UseCustomKeyHandlers. Replacing this property later does not redo that call.
    ''' </summary>
    Public Property Tabs() As Layout.Tabs.TabStrip
    ''' <summary>
    ''' Must exist before Tabs is built, because the TabStrip constructor receives a list that
    ''' contains it. Its Name, "Grid", is also the name string given to the Grid control.
    ''' </summary>
    Public Property GridTab() As Layout.Tabs.Tab
    ''' <summary>
    ''' The only button given an explicit Name, and that Name ("ExportToExcel") differs from the
    ''' property name. It is also the only button given a security group and an IsDataAction
    ''' setting.
    ''' </summary>
    Public Property ExportToExcelButton() As Controls.Buttons.Button

    ''' <summary>
    ''' The filter controls and their labels are not part of IFields. Each control's Name is set to
    ''' the same text as its property name.
    ''' </summary>
    Public Property AssetSerialNoFilterTextBox() As Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Each filter control has a companion _Label property. New creates each pair one after the
    ''' other; the label gets IsFilterLabel True and white text, and the control gets IsFilter True.
    ''' </summary>
    Public Property AssetSerialNoFilterTextBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Status filter. Its name carries the Filter prefix and the stem of the hidden
    ''' FilterAssetPreCheckInStatusID column, not of the visible AssetPreCheckInStatusName column.
    ''' </summary>
    Public Property FilterAssetPreCheckInStatusIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property FilterAssetPreCheckInStatusIDFilterComboBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Pre check-in date range. The From and To pickers correspond to the AddedDateTime column
    ''' shown in both grids.
    ''' </summary>
    Public Property AddedFromDateFilterDatePicker() As Controls.DateTimePickers.DatePicker
    Public Property AddedFromDateFilterDatePicker_Label() As Controls.Labels.Label
    Public Property AddedToDateFilterDatePicker() As Controls.DateTimePickers.DatePicker
    Public Property AddedToDateFilterDatePicker_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Pre check-in user filter. Both grids hold AddedByUID as a hidden numeric column and
    ''' AddedByUserDisplayName as the visible text column.
    ''' </summary>
    Public Property AddedByUIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property AddedByUIDFilterComboBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Client filter. It pairs with the hidden ConsignmentClientID column, while the grids show
    ''' ConsignmentClientName.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' A free-text filter on the same stem as the visible TrackingCode column.
    ''' AssetSerialNoFilterTextBox pairs with the visible AssetSerialNo column in the same way.
    ''' </summary>
    Public Property TrackingCodeFilterTextBox() As Controls.TextBoxes.NonMaskedTextBox
    Public Property TrackingCodeFilterTextBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Return reason filter. It pairs with the hidden ReturnReasonID column, and the grids show
    ''' ReturnReasonName.
    ''' </summary>
    Public Property ReturnReasonIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property ReturnReasonIDFilterComboBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Check-in date range. It corresponds to the CheckedInDateTime column shown in both grids.
    ''' </summary>
    Public Property CheckedInFromDateFilterDatePicker() As Controls.DateTimePickers.DatePicker
    Public Property CheckedInFromDateFilterDatePicker_Label() As Controls.Labels.Label
    Public Property CheckedInToDateFilterDatePicker() As Controls.DateTimePickers.DatePicker
    Public Property CheckedInToDateFilterDatePicker_Label() As Controls.Labels.Label
    ''' <summary>
    ''' The CheckedInByUID, AssetTypeID and AssetModelID combos follow the same pairing as the other
    ''' combos: a hidden ID column in both grids and a visible name column beside it.
    ''' </summary>
    Public Property CheckedInByUIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property CheckedInByUIDFilterComboBox_Label() As Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label() As Controls.Labels.Label
    Public Property AssetModelIDFilterComboBox() As Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label() As Controls.Labels.Label
    ''' <summary>
    ''' Main result grid, built in New from the Grid_Columns type. It is keyed on the FullList item
    ''' ID field, and New assigns all 32 of its column properties before creating it.
    ''' </summary>
    Public Property Grid() As Controls.Grids.Grid

    ''' <summary>
    ''' This second grid has the same visible data columns as Grid, but no AssetID,
    ''' HasSalesOrderLineID or button column. It is not part of IFields.
    ''' </summary>
    Public Property AssetPreCheckInItem_ExportGrid() As Controls.Grids.Grid
    ''' <summary>
    ''' Order matters in this constructor. _cfg comes first because the last line uses it. GridTab
    ''' is built before Tabs. Every Grid_Columns and export column is assigned before the grid that
    ''' takes its type.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)
        ' _cfg is ReadOnly, so New is the only place it can be set. The value is stored without
        ' any check, and the constructor reads it again only in the final key-handler call on
        ' Tabs.
        _cfg = configuration
        ' The title caption is the same text as GridTab's caption. Changing one leaves the other
        ' unchanged.
        HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Pre Checked In Assets"}
        ' Size 12 and yellow set the subtitle apart from the size-14 white title. Because no
        ' Caption is set here, its text must be supplied by other code.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Reads the current user once, so Settings.WFSV.CurrentUser must already be set when
        ' Fields is built. The caption is fixed here and does not follow a later change of user.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' The expanded and collapsed labels share caption, font and colour, and differ only in
        ' orientation. Keep the two in step when restyling either one.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Neither arrow button has an access-key marker in its caption, unlike Filter, Clear and
        ' Export to Excel. Adding one would have to avoid the F, L and P letters already taken.
        FilterPanelCollapseButton = New Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' The & marks the access-key letter, so Filter, Clear and Export to Excel take Alt+F,
        ' Alt+L and Alt+P. Keep these letters distinct when adding captions.
        FilterPanelFilterButton = New Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' Uses size 8 with the extra True argument. The colour comes from explicit RGB values
        ' rather than the Color.Yellow used on the subtitle, so the two yellows are not the same
        ' colour.
        Filter_ValidationLabel = New Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' Only these three labels, plus the filter controls and their labels, get
        ' DesignPermissionType ALLOW. The header labels, the four filter-panel buttons and the
        ' export button get no DesignPermissionType in this class.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The collapsed label needs its own ALLOW line. It does not pick the setting up from the
        ' expanded label, even though the two share a caption.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' With this line, all three filter-panel labels carry the same design permission.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' GridTab is created here, well before Tabs, because the TabStrip constructor at the end
        ' of New takes a list that already contains it.
        GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Pre Checked In Assets"}
        ' The same security group text appears on this tab, the export button, both grids and
        ' every visible data column. Renaming the group means changing every occurrence, or those
        ' parts fall under a different group.
        GridTab.ControlPermissions.SecurityGroup = "Asset Pre Check In Summary"
        ' Caption, Name, height and IsDataAction are all set in one initializer. IsDataAction is
        ' False here and is not set on any other control in this class.
        ExportToExcelButton = New Controls.Buttons.Button() With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
        ' The export button is the only button given a security group. The filter-panel buttons
        ' have none, so they do not fall under the summary group.
        ExportToExcelButton.ControlPermissions.SecurityGroup = "Asset Pre Check In Summary"
        ' Every filter control follows one pattern: IsFilter True and Height 23, then
        ' DesignPermissionType ALLOW on the next line, then a label with IsFilterLabel True and
        ' its own ALLOW line.
        AssetSerialNoFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
        ' DesignPermissionType is set separately on each control and on each label. The 13 filters
        ' give 26 such lines, and a new filter needs both of its own.
        AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The caption "Serial No:" repeats the serial number column header with a colon added, as
        ' most filter labels do for their column.
        AssetSerialNoFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
        AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' No items, data source or selected value are set on any combo box in this class. Only
        ' Name, IsFilter and Height are given here.
        FilterAssetPreCheckInStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "FilterAssetPreCheckInStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterAssetPreCheckInStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The label says "Status:", matching the header of the visible status column rather than
        ' the hidden status ID column the control's name follows.
        FilterAssetPreCheckInStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
        FilterAssetPreCheckInStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Day and month are both 01 in each bound, so the text reads the same whether it is parsed
        ' day-first or month-first. A bound such as 31/12/2049 would not.
        AddedFromDateFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "AddedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        ' Set on each filter control right after it is built. A new filter without this line would
        ' differ from all the others here.
        AddedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The caption says Date From, while the grid header says Date/Time. The picker's
        ' dd/MM/yyyy format has no time part.
        AddedFromDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pre Check In Date From:"}
        AddedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Same display format and bounds as the From picker. The From and To values are separate
        ' controls and are not tied to each other here.
        AddedToDateFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "AddedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        AddedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        AddedToDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pre Check In Date To:"}
        AddedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Combo for the pre check-in user. Its stem is the same as the hidden AddedByUID column in
        ' both grids.
        AddedByUIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AddedByUIDFilterComboBox", .IsFilter = True, .Height = 23}
        AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The caption joins the two-line "Pre Check In" / "User" column header onto one line and
        ' adds a colon.
        AddedByUIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pre Check In User:"}
        AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Client combo, sharing its stem with the hidden ConsignmentClientID column.
        ConsignmentClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ConsignmentClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' A text box rather than a combo, like the serial number filter. Both grids show
        ' TrackingCode directly as a visible column.
        TrackingCodeFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "TrackingCodeFilterTextBox", .IsFilter = True, .Height = 23}
        TrackingCodeFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        TrackingCodeFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tracking Code:"}
        TrackingCodeFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Reason combo. Both grids pair the hidden ReturnReasonID column with the visible
        ' ReturnReasonName column.
        ReturnReasonIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
        ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' This caption repeats the "Return Reason" column header with a colon, as the Serial No,
        ' Tracking Code, Consignment Client, Asset Type, Asset Model and Status labels do for
        ' theirs.
        ReturnReasonIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Return Reason:"}
        ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Check-in date range. It uses the same format and bounds as the pre check-in pickers, so
        ' the four stay consistent when edited together.
        CheckedInFromDateFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "CheckedInFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        CheckedInFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' The label text drops the "Pre" used by the pre check-in pickers. The two date ranges
        ' differ only in caption and name.
        CheckedInFromDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Check In Date From:"}
        CheckedInFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Check-in To picker, with the same dd/MM/yyyy format and the same 1900 and 2050 bounds as
        ' the other three pickers.
        CheckedInToDateFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "CheckedInToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        CheckedInToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        CheckedInToDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Check In Date To:"}
        CheckedInToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Check-in user combo. CheckedInByUID is hidden and CheckedInByUserDisplayName is visible
        ' in both grids.
        CheckedInByUIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "CheckedInByUIDFilterComboBox", .IsFilter = True, .Height = 23}
        CheckedInByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        CheckedInByUIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Check In User:"}
        CheckedInByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Asset type combo, paired with the hidden AssetTypeID column and the visible
        ' AssetTypeName column.
        AssetTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        ' Last filter built. AssetID, AssetPreCheckInItemID, HasSalesOrderLineID and
        ' TrafficLightID are the hidden ID columns with no filter control here.
        AssetModelIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ALLOW
        AssetModelIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ALLOW

        ' The first six columns use literal names rather than DAL field constants. They are
        ' hidden, and the export grid repeats them unchanged.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each of these hidden columns passes Nothing for header and width. Among the six, only
        ' the error button column sets a width.
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' All six use ColumnType.TextBox, MiddleLeft alignment and HIDDEN permission, and none
        ' gives a security group.
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column pinned left. It has an explicit width of 21 but is hidden like the other
        ' five.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Last of the six literal-named columns. The same six names, in the same order, open the
        ' export grid.
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Data columns are named from AssetPreCheckInItem_FullList.Fields. Each name must match a
        ' field in that list for the column to bind to it.
        Grid_Columns.AddedByUID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ADDEDBYUID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' AssetID is hidden and appears only in this grid; the export grid has no AssetID column.
        Grid_Columns.AssetID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden ID columns are Numeric with no header, width or security group. Among them, only
        ' HasSalesOrderLineID is a CheckBox column.
        Grid_Columns.AssetModelID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETMODELID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This FullList item ID constant is also the key field passed to the Grid constructor, so
        ' this hidden column and the grid key name the same field.
        Grid_Columns.AssetPreCheckInItemID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETPRECHECKINITEMID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden type ID. The visible AssetTypeName column further down is the one users see.
        Grid_Columns.AssetTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETTYPEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden check-in user ID, sharing its stem with the CheckedInByUID filter combo.
        Grid_Columns.CheckedInByUID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.CHECKEDINBYUID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden client ID, sharing its stem with the client filter combo.
        Grid_Columns.ConsignmentClientID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.CONSIGNMENTCLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shares its stem with the status filter combo. The visible status column further down
        ' uses a different field, ASSETPRECHECKINSTATUSNAME.
        Grid_Columns.FilterAssetPreCheckInStatusID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.FILTERASSETPRECHECKINSTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Must be assigned before EditAssetButton is built further down. That call passes the
        ' current value of this shared property, so moving this line after it would pass Nothing.
        Grid_Columns.HasSalesOrderLineID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.HASSALESORDERLINEID, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden reason ID behind the visible Return Reason column.
        Grid_Columns.ReturnReasonID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.RETURNREASONID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden, and matched by no filter control in this class. The export grid carries the same
        ' column.
        Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible data columns are READONLY and sit under the summary security group, so the grid
        ' shows data but offers no editing through these columns.
        Grid_Columns.AssetSerialNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETSERIALNO, Controls.Grids.ColumnType.TextBox, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the header over two lines, giving "Pre Check In" above "Date/Time".
        ' Both format strings give a two-digit day, abbreviated month name, four-digit year and
        ' 24-hour time.
        Grid_Columns.AddedDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ADDEDDATETIME, Controls.Grids.ColumnType.TextBox, "Pre Check In " & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The header breaks after "Pre Check In" with no trailing space. The Date/Time column
        ' above does end its first part with a space, so the two headers are built slightly
        ' differently.
        Grid_Columns.AddedByUserDisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ADDEDBYUSERDISPLAYNAME, Controls.Grids.ColumnType.TextBox, "Pre Check In" & vbCrLf & "User", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 30, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible client name. The matching client ID stays hidden above.
        Grid_Columns.ConsignmentClientName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.CONSIGNMENTCLIENTNAME, Controls.Grids.ColumnType.TextBox, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible, and filtered by text through TrackingCodeFilterTextBox, which shares its stem.
        Grid_Columns.TrackingCode = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.TRACKINGCODE, Controls.Grids.ColumnType.TextBox, "Tracking Code", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 28, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible reason text for the hidden ReturnReasonID column.
        Grid_Columns.ReturnReasonName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.RETURNREASONNAME, Controls.Grids.ColumnType.TextBox, "Return Reason", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A CheckBox column that is read-only, so the tick shows the stored value and cannot be
        ' changed from the grid.
        Grid_Columns.WorkReqAtCheckInIsYes = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.WORKREQATCHECKINISYES, Controls.Grids.ColumnType.CheckBox, "Needs Work?", 60, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns have a fixed width of 5 and carry no data field. Their names are
        ' literals, not DAL constants.
        Grid_Columns.PreSeparator136971 = New Controls.Grids.GridColumn("PreSeparator136971", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same header split and date/time format as the pre check-in date column, so the two dates
        ' display alike.
        Grid_Columns.CheckedInDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.CHECKEDINDATETIME, Controls.Grids.ColumnType.TextBox, "Check In" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Two-line header in the same style as the pre check-in user column, with "Check In" above
        ' "User".
        Grid_Columns.CheckedInByUserDisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.CHECKEDINBYUSERDISPLAYNAME, Controls.Grids.ColumnType.TextBox, "Check In" & vbCrLf & "User", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 30, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' MiddleLeft aligned like the other text columns. Only the two date columns and Needs
        ' Work? use MiddleCenter.
        Grid_Columns.AssetTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETTYPENAME, Controls.Grids.ColumnType.TextBox, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Last unpinned visible column. Every visible column after it in this grid is pinned
        ' right.
        Grid_Columns.AssetModelName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETMODELNAME, Controls.Grids.ColumnType.TextBox, "Asset Model", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator, Status and the Asset button are the three visible columns pinned right.
        ' They stay in view while the other columns scroll. The export grid pins none of its
        ' visible columns.
        Grid_Columns.PreSeparator136977 = New Controls.Grids.GridColumn("PreSeparator136977", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned right, between the separator before it and the button after it. It takes the
        ' summary security group, while the button that follows takes "Assets".
        Grid_Columns.AssetPreCheckInStatusName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETPRECHECKINSTATUSNAME, Controls.Grids.ColumnType.TextBox, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        'This button will be shown ONLY if there is an Order linked to it. Use HasSalesOrderLineID field to determine
        Grid_Columns.EditAssetButton = New Controls.Grids.GridColumn("GRID_EDITASSETBUTTON", Controls.Grids.ColumnType.Button, "Asset >>", 68, PinnedColumnPosition.Right, PermissionType.ALLOW, True, False, False, False, Nothing, Nothing, Nothing, "Assets", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasSalesOrderLineID)

        ' Grid receives only the Grid_Columns type, not the column objects. Any property of
        ' Grid_Columns not assigned above is Nothing when read through that type. The button
        ' column uses the "Assets" group, while everything else here uses the summary group.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.Fields.ASSETPRECHECKINITEMID, PermissionType.ALLOW, False, False, True, False, False, False, "Asset Pre Check In Summary", False, Nothing, Nothing, Nothing, False, False)

        ' The export grid starts with the same six hidden columns, built as separate objects from
        ' those of the main grid.
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The arguments here match the main grid's column of the same name exactly. Editing one
        ' without the other makes the two grids differ.
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned left with width 21, matching the main grid's error button column.
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Export columns take their names from AssetPreCheckInItem_ExportList.Fields, not
        ' FullList. A column copied from the main grid must have its name constant switched.
        AssetPreCheckInItem_ExportGrid_Columns.AddedByUID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ADDEDBYUID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the main grid, there is no AssetID or HasSalesOrderLineID column here, and no
        ' button column below. The export therefore carries no asset link data.
        AssetPreCheckInItem_ExportGrid_Columns.AssetModelID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETMODELID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the same ExportList constant as the export grid's key argument, so this column and
        ' the key name the same field.
        AssetPreCheckInItem_ExportGrid_Columns.AssetPreCheckInItemID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETPRECHECKINITEMID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Export hidden columns keep the main grid's order, minus AssetID and HasSalesOrderLineID.
        AssetPreCheckInItem_ExportGrid_Columns.AssetTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETTYPEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.CheckedInByUID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.CHECKEDINBYUID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.ConsignmentClientID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.CONSIGNMENTCLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.FilterAssetPreCheckInStatusID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.FILTERASSETPRECHECKINSTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.ReturnReasonID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.RETURNREASONID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Last hidden export column. The visible ones start with the serial number next.
        AssetPreCheckInItem_ExportGrid_Columns.TrafficLightID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' First visible export column. Header, permission, security group and other settings are
        ' the same as on the main grid's serial number column.
        AssetPreCheckInItem_ExportGrid_Columns.AssetSerialNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETSERIALNO, Controls.Grids.ColumnType.TextBox, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same header and format as the main grid's column. Its header text has no trailing space
        ' before the line break, so the two headers are not character-for-character equal.
        AssetPreCheckInItem_ExportGrid_Columns.AddedDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ADDEDDATETIME, Controls.Grids.ColumnType.TextBox, "Pre Check In" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The header matches the main grid's pre check-in user column exactly, line break
        ' included.
        AssetPreCheckInItem_ExportGrid_Columns.AddedByUserDisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ADDEDBYUSERDISPLAYNAME, Controls.Grids.ColumnType.TextBox, "Pre Check In" & vbCrLf & "User", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 30, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.ConsignmentClientName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.CONSIGNMENTCLIENTNAME, Controls.Grids.ColumnType.TextBox, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Tracking code. Like every visible export column, it is read-only and unpinned.
        AssetPreCheckInItem_ExportGrid_Columns.TrackingCode = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.TRACKINGCODE, Controls.Grids.ColumnType.TextBox, "Tracking Code", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 28, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.ReturnReasonName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.RETURNREASONNAME, Controls.Grids.ColumnType.TextBox, "Return Reason", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A read-only CheckBox column, as in the main grid, with the same width 60 and centred
        ' alignment.
        AssetPreCheckInItem_ExportGrid_Columns.WorkReqAtCheckInIsYes = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.WORKREQATCHECKINISYES, Controls.Grids.ColumnType.CheckBox, "Needs Work?", 60, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator name differs from the main grid's one; these names only need to be unique
        ' within their own structure.
        AssetPreCheckInItem_ExportGrid_Columns.PreSeparator136997 = New Controls.Grids.GridColumn("PreSeparator136997", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Check-in date column, with the same two-line header and the same pair of format strings
        ' as in the main grid.
        AssetPreCheckInItem_ExportGrid_Columns.CheckedInDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.CHECKEDINDATETIME, Controls.Grids.ColumnType.TextBox, "Check In" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.CheckedInByUserDisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.CHECKEDINBYUSERDISPLAYNAME, Controls.Grids.ColumnType.TextBox, "Check In" & vbCrLf & "User", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 30, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AssetPreCheckInItem_ExportGrid_Columns.AssetTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETTYPENAME, Controls.Grids.ColumnType.TextBox, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Asset model name. In the export grid it is followed by an unpinned separator rather than
        ' a right-pinned block.
        AssetPreCheckInItem_ExportGrid_Columns.AssetModelName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETMODELNAME, Controls.Grids.ColumnType.TextBox, "Asset Model", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Neither this separator nor Status is pinned in the export grid, unlike the matching
        ' columns in the main grid.
        AssetPreCheckInItem_ExportGrid_Columns.PreSeparator137003 = New Controls.Grids.GridColumn("PreSeparator137003", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Last export column. Nothing follows it, because the export grid has no button column.
        AssetPreCheckInItem_ExportGrid_Columns.AssetPreCheckInStatusName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETPRECHECKINSTATUSNAME, Controls.Grids.ColumnType.TextBox, "Status", Nothing, PinnedColumnPosition.None, PermissionType.READONLY, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same settings and security group as Grid, keyed on the ExportList item ID. All export
        ' columns must be assigned above this line for the same reason as for Grid.
        AssetPreCheckInItem_ExportGrid = New Controls.Grids.Grid("AssetPreCheckInItem_ExportGrid", GetType(AssetPreCheckInItem_ExportGrid_Columns), GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields.ASSETPRECHECKINITEMID, PermissionType.ALLOW, False, False, True, False, False, False, "Asset Pre Check In Summary", False, Nothing, Nothing, Nothing, False, False)

        ' The tab list holds only GridTab, so the export grid is not placed on a tab of its own.
        ' The second argument is the same text as GridTab's Name.
        Tabs = New Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
        ' Uses _cfg, so this call must stay after _cfg is assigned at the top of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Column registry passed to Grid by type. Its properties are Shared, so there is one set per
    ''' process. Building another Fields replaces every column object, and code reading Grid_Columns
    ''' afterwards gets the newer ones.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Each property starts as Nothing and is filled by New. Being Shared, the values live on
        ''' the type itself, so a Grid_Columns instance carries no column data.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        ''' <summary>
        ''' Error button column, the only one pinned left in this structure.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        ''' <summary>
        ''' The hidden ID columns follow, in alphabetical order of their names.
        ''' </summary>
        Public Shared Property AddedByUID As Controls.Grids.GridColumn
        ''' <summary>
        ''' Present only here, not in the export structure.
        ''' </summary>
        Public Shared Property AssetID As Controls.Grids.GridColumn
        Public Shared Property AssetModelID As Controls.Grids.GridColumn
        ''' <summary>
        ''' Column for the same field the grid is keyed on.
        ''' </summary>
        Public Shared Property AssetPreCheckInItemID As Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property CheckedInByUID As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As Controls.Grids.GridColumn
        Public Shared Property FilterAssetPreCheckInStatusID As Controls.Grids.GridColumn
        ''' <summary>
        ''' New reads this back as the last argument of EditAssetButton, so it must already be
        ''' assigned by then in the same call.
        ''' </summary>
        Public Shared Property HasSalesOrderLineID As Controls.Grids.GridColumn
        Public Shared Property ReturnReasonID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        ''' <summary>
        ''' The visible columns follow. They are no longer alphabetical but in the order New assigns
        ''' them.
        ''' </summary>
        Public Shared Property AssetSerialNo As Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As Controls.Grids.GridColumn
        Public Shared Property AddedByUserDisplayName As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As Controls.Grids.GridColumn
        Public Shared Property TrackingCode As Controls.Grids.GridColumn
        Public Shared Property ReturnReasonName As Controls.Grids.GridColumn
        Public Shared Property WorkReqAtCheckInIsYes As Controls.Grids.GridColumn
        ''' <summary>
        ''' Separator between the pre check-in group and the check-in group of visible columns. New
        ''' names it with a literal.
        ''' </summary>
        Public Shared Property PreSeparator136971 As Controls.Grids.GridColumn
        Public Shared Property CheckedInDateTime As Controls.Grids.GridColumn
        Public Shared Property CheckedInByUserDisplayName As Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As Controls.Grids.GridColumn
        Public Shared Property AssetModelName As Controls.Grids.GridColumn
        ''' <summary>
        ''' First of the three columns pinned right.
        ''' </summary>
        Public Shared Property PreSeparator136977 As Controls.Grids.GridColumn
        Public Shared Property AssetPreCheckInStatusName As Controls.Grids.GridColumn
        ''' <summary>
        ''' Button column, the only column with ALLOW permission and the "Assets" group. New passes
        ''' it HasSalesOrderLineID.
        ''' </summary>
        Public Shared Property EditAssetButton As Controls.Grids.GridColumn

    End Structure

    ''' <summary>
    ''' Column registry for the export grid, Shared in the same way as Grid_Columns. It must list a
    ''' property for every column the constructor assigns to it, and the reverse.
    ''' </summary>
    Friend Structure AssetPreCheckInItem_ExportGrid_Columns

        ''' <summary>
        ''' The same six hidden column names as Grid_Columns. New fills the export grid's set
        ''' separately.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        ''' <summary>
        ''' Hidden IDs in alphabetical order, as in Grid_Columns but without AssetID and
        ''' HasSalesOrderLineID.
        ''' </summary>
        Public Shared Property AddedByUID As Controls.Grids.GridColumn
        Public Shared Property AssetModelID As Controls.Grids.GridColumn
        ''' <summary>
        ''' Column for the export grid's key field.
        ''' </summary>
        Public Shared Property AssetPreCheckInItemID As Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property CheckedInByUID As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As Controls.Grids.GridColumn
        Public Shared Property FilterAssetPreCheckInStatusID As Controls.Grids.GridColumn
        Public Shared Property ReturnReasonID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        ''' <summary>
        ''' The visible export columns, all READONLY and unpinned, in the order New assigns them.
        ''' </summary>
        Public Shared Property AssetSerialNo As Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As Controls.Grids.GridColumn
        Public Shared Property AddedByUserDisplayName As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As Controls.Grids.GridColumn
        Public Shared Property TrackingCode As Controls.Grids.GridColumn
        Public Shared Property ReturnReasonName As Controls.Grids.GridColumn
        Public Shared Property WorkReqAtCheckInIsYes As Controls.Grids.GridColumn
        ''' <summary>
        ''' Separator with its own literal name, distinct from the main grid's separator.
        ''' </summary>
        Public Shared Property PreSeparator136997 As Controls.Grids.GridColumn
        Public Shared Property CheckedInDateTime As Controls.Grids.GridColumn
        Public Shared Property CheckedInByUserDisplayName As Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As Controls.Grids.GridColumn
        Public Shared Property AssetModelName As Controls.Grids.GridColumn
        ''' <summary>
        ''' Unpinned here, unlike the matching separator in Grid_Columns.
        ''' </summary>
        Public Shared Property PreSeparator137003 As Controls.Grids.GridColumn
        ''' <summary>
        ''' Final member. There is no EditAssetButton property in this structure.
        ''' </summary>
        Public Shared Property AssetPreCheckInStatusName As Controls.Grids.GridColumn

    End Structure

End Class
End Namespace
