Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_ProcessingReport.Details


''' <summary>
''' Builds every label, button, filter, tab and grid column for the client processing report and
''' exposes them as properties. All of it is created in the constructor; nothing is created on first
''' use.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Kept from the constructor for the key-handler setup on the tabs at its end.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Title label for the header panel. Like every control property in this class it has a public
    ''' setter, and only the constructor fills it. If other code assigns a new object later, only
    ''' the reference held here changes. Any container already given the old label keeps showing
    ''' that one.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    ''' <summary>
    ''' Subtitle label. The constructor sets a size 12 font and yellow text but no caption, so it
    ''' shows nothing until some other code gives it one.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    ''' <summary>
    ''' The one header label whose text is not a fixed string. Its caption joins two values of the
    ''' current user with " - " between them, so a name value and a role value become "name - role".
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
    ''' <summary>
    ''' Clear and Filter buttons for the filter panel. Their captions give them access keys: l for
    ''' Clear and F for Filter. No event handler is attached in this class; it only creates the
    ''' control objects.
    ''' </summary>
    Public Property FilterPanelClearButton As Controls.Buttons.Button
    Public Property FilterPanelFilterButton As Controls.Buttons.Button
    ''' <summary>
    ''' Expanded and collapsed filter labels both carry the caption "Filters". These two labels, the
    ''' validation label and every filter input and filter label get ReadOnly at design permission
    ''' level. The header labels and the four panel buttons do not.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    ''' <summary>
    ''' Collapse and expand buttons, captioned "&lt;&lt;" and "&gt;&gt;". Neither caption contains
    ''' &amp;, so unlike Filter and Clear these two buttons have no access key. Both are 29 high.
    ''' </summary>
    Public Property FilterPanelCollapseButton As Controls.Buttons.Button
    Public Property FilterPanelExpandButton As Controls.Buttons.Button
    ''' <summary>
    ''' Validation message label. It is the only label that passes True as the first flag to
    ''' GetFont. Its size of 8 is also smaller than any other label font set here.
    ''' </summary>
    Public Property Filter_ValidationLabel As Controls.Labels.Label
    ''' <summary>
    ''' An auto-property initialiser, so the value is in place before the constructor body runs.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4364
    ''' <summary>
    ''' Tab strip, assigned as the last statement inside the constructor's With block. It is Nothing
    ''' until then, so nothing earlier in the constructor can use it. The key handler call comes
    ''' after it for the same reason.
    ''' </summary>
    Public Property Tabs As Layout.Tabs.TabStrip

    ''' <summary>
    ''' The only tab. The strip is handed this object itself, so assigning a different Tab to this
    ''' property later leaves the strip holding the original one.
    ''' </summary>
    Public Property SalesOrderLine_ProcessingSummaryTab As Layout.Tabs.Tab
    ''' <summary>
    ''' One export button per breakdown. All seven share height 29, IsDataAction False and the
    ''' "Client Reports" group.
    ''' </summary>
    Public Property ExportSalesOrderLine_ProcessingButton As Controls.Buttons.Button
    ''' <summary>
    ''' Each export button's Name is its property name without the trailing "Button". For example,
    ''' this property has the Name "ExportSalesOrderLine_CheckedInBreakdown". The captions do not
    ''' follow the names: this one shows "Scan &amp; Sort Breakdown".
    ''' </summary>
    Public Property ExportSalesOrderLine_CheckedInBreakdownButton As Controls.Buttons.Button
    Public Property ExportSalesOrderLine_CheckInPhotoBreakdownButton As Controls.Buttons.Button
    ''' <summary>
    ''' Its caption reads "Stocktake Breakdown", although the property and its Name say
    ''' StockCageReSort. Code that looks the button up must use the Name string; the caption will
    ''' not match it.
    ''' </summary>
    Public Property ExportSalesOrderLine_StockCageReSortBreakdownButton As Controls.Buttons.Button
    Public Property ExportSalesOrderLine_ProcessingBreakdownButton As Controls.Buttons.Button
    Public Property ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton As Controls.Buttons.Button
    ''' <summary>
    ''' Destruction export button, with access key k. No event handler is attached to it or to the
    ''' other six export buttons in this class.
    ''' </summary>
    Public Property ExportSalesOrderLine_DestructionBreakdownButton As Controls.Buttons.Button

    ''' <summary>
    ''' Each filter input has a label property whose name adds "_Label", for example
    ''' DateFromFilterDatePicker and DateFromFilterDatePicker_Label. The input and its label are
    ''' separate objects, tied only by these names. The constructor marks inputs with IsFilter and
    ''' labels with IsFilterLabel.
    ''' </summary>
    Public Property DateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker_Label As Controls.Labels.Label
    ''' <summary>
    ''' Date To picker. It has the same format, bounds, height and required flag as Date From. The
    ''' constructor sets no rule between the two dates, such as To falling on or after From.
    ''' </summary>
    Public Property DateToFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker_Label As Controls.Labels.Label
    ''' <summary>
    ''' Required combo for the consignment client. Its field constant, CONSIGNMENTCLIENTID, is also
    ''' the third argument passed to the grid; no other filter's field is passed there.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Controls.Labels.Label
    ''' <summary>
    ''' Service type combo, an optional filter. No items or data source are set for any combo in
    ''' this class, so each one is empty when the constructor returns.
    ''' </summary>
    Public Property ServiceTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ServiceTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property ServiceContractIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ServiceContractIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Controls.Labels.Label
    ''' <summary>
    ''' Model combo. Its label reads only "Model:", the same word the grid uses as the header of the
    ''' visible model name column.
    ''' </summary>
    Public Property AssetModelIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Controls.Labels.Label
    ''' <summary>
    ''' Summary grid. The grid itself gets the ReadOnly permission, while its visible columns pass
    ''' ReadWrite. How the two settings combine is decided inside Grid, not here.
    ''' </summary>
    Public Property SalesOrderLine_ProcessingSummaryGrid As Controls.Grids.Grid

    ''' <summary>
    ''' Holds the grid's column definitions as shared properties. Being shared, they belong to the
    ''' type rather than to a Fields instance. Each new Fields therefore overwrites them for every
    ''' instance that already exists.
    ''' </summary>
    Friend Structure SalesOrderLine_ProcessingSummaryGrid_Columns

        ''' <summary>
        ''' The structure is Friend and these shared properties have public setters, so any code in
        ''' the same assembly can read or replace a column. A replacement is seen through the
        ''' structure type by every Fields instance.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' Hidden key columns. The first visible column is AssetTypeName.
        ''' </summary>
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ConsignmentClientID As GridColumn
        ''' <summary>
        ''' The key columns are named by constants from SalesOrderLine_ProcessingSummaryList.Fields.
        ''' This differs from the indicator and separator columns, which use literal strings.
        ''' Renaming a field in that list renames the matching column here.
        ''' </summary>
        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property ServiceTypeID As GridColumn
        ''' <summary>
        ''' Visible name columns. Each is pinned left, has ReadWrite permission and carries the
        ''' "Client Reports" group. They are the only columns that pass a number as the eleventh
        ''' argument: 25 for type and 50 for model.
        ''' </summary>
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        ''' <summary>
        ''' The first of eleven separator columns. The numbers in their names appear only inside the
        ''' name strings, so nothing in this class orders or looks up columns by them.
        ''' </summary>
        Public Shared Property PostSeparator107025 As GridColumn
        ''' <summary>
        ''' The Scan &amp; Sortation block holds seven count columns, from TotalNoOfCaps through
        ''' TotalCheckedInAssetCount. PostSeparator107031 closes the block.
        ''' </summary>
        Public Shared Property TotalNoOfCaps As GridColumn
        Public Shared Property TotalReverseRepairCount As GridColumn
        Public Shared Property TotalCleanAtCheckInCount As GridColumn
        Public Shared Property TotalRepairAtCheckInCount As GridColumn
        ''' <summary>
        ''' These three adjacent columns each read a separate field, and each is summed on its own.
        ''' Nothing in this class adds the first two to produce the third.
        ''' </summary>
        Public Shared Property TotalAllCheckedInExceptForeignAsset As GridColumn
        Public Shared Property TotalOriginalForeignAssetCount As GridColumn
        Public Shared Property TotalCheckedInAssetCount As GridColumn
        Public Shared Property PostSeparator107031 As GridColumn
        ''' <summary>
        ''' Check-in photo count is a block of one column, with a separator on each side.
        ''' </summary>
        Public Shared Property TotalCheckInPhotoCount As GridColumn
        Public Shared Property PostSeparator119065 As GridColumn
        ''' <summary>
        ''' Stocktake assets and dispatch picks share one two-column block, between
        ''' PostSeparator119065 and PostSeparator134343.
        ''' </summary>
        Public Shared Property TotalStocktakeAssetCount As GridColumn
        Public Shared Property TotalDispatchPickCount As GridColumn
        Public Shared Property PostSeparator134343 As GridColumn
        ''' <summary>
        ''' Declared in the same order as they are assigned in the constructor. Each test stage
        ''' keeps the sequence: pass, pass after repair, fail, critical fail, complete.
        ''' </summary>
        Public Shared Property TotalVisualTestPassCount As GridColumn
        Public Shared Property TotalVisualTestPassAfterRepairCount As GridColumn
        Public Shared Property TotalVisualTestFailCount As GridColumn
        Public Shared Property TotalVisualTestCriticalFailCount As GridColumn
        Public Shared Property TotalVisualTestCompleteCount As GridColumn
        Public Shared Property PostSeparator107059 As GridColumn
        Public Shared Property TotalFunctionalTestPassCount As GridColumn
        Public Shared Property TotalFunctionalTestPassAfterRepairCount As GridColumn
        Public Shared Property TotalFunctionalTestFailCount As GridColumn
        Public Shared Property TotalFunctionalTestCriticalFailCount As GridColumn
        Public Shared Property TotalFunctionalTestCompleteCount As GridColumn
        ''' <summary>
        ''' The separator numbers do not rise with position: 107059 comes before 107039 and 107044.
        ''' Only the name strings use them, so their order means nothing here.
        ''' </summary>
        Public Shared Property PostSeparator107039 As GridColumn
        Public Shared Property TotalLoadTestPassCount As GridColumn
        Public Shared Property TotalLoadTestPassAfterRepairCount As GridColumn
        Public Shared Property TotalLoadTestFailCount As GridColumn
        Public Shared Property TotalLoadTestCriticalFailCount As GridColumn
        Public Shared Property TotalLoadTestCompleteCount As GridColumn
        Public Shared Property PostSeparator107044 As GridColumn
        Public Shared Property TotalCleaningCheckTestPassCount As GridColumn
        Public Shared Property TotalCleaningCheckTestPassAfterRepairCount As GridColumn
        Public Shared Property TotalCleaningCheckTestFailCount As GridColumn
        Public Shared Property TotalCleaningCheckTestCriticalFailCount As GridColumn
        Public Shared Property TotalCleaningCheckTestCompleteCount As GridColumn
        Public Shared Property PostSeparator107054 As GridColumn
        Public Shared Property TotalPackingTestPassCount As GridColumn
        Public Shared Property TotalPackingTestPassAfterRepairCount As GridColumn
        Public Shared Property TotalPackingTestFailCount As GridColumn
        Public Shared Property TotalPackingTestCriticalFailCount As GridColumn
        Public Shared Property TotalPackingTestCompleteCount As GridColumn
        Public Shared Property PostSeparator107049 As GridColumn
        ''' <summary>
        ''' The outcome block follows the five test stages. It holds four counts: completed without
        ''' a critical fail, pallets not dispatched, completed with a critical fail, and dispatched
        ''' or transferred before completion.
        ''' </summary>
        Public Shared Property ProcessingCompleteCount As GridColumn
        Public Shared Property ProcessingCompleteStockLocationCount As GridColumn
        Public Shared Property CriticalFailCount As GridColumn
        Public Shared Property DispatchedOrTransferredBeforeProcessingCompleteCount As GridColumn
        Public Shared Property PostSeparator110190 As GridColumn
        ''' <summary>
        ''' Foreign asset block of two columns, between PostSeparator110190 and PostSeparator125845.
        ''' </summary>
        Public Shared Property TotalAddedAtCheckInExForeignAssetCount As GridColumn
        Public Shared Property TotalForeignAssetConfirmedCount As GridColumn
        Public Shared Property PostSeparator125845 As GridColumn
        ''' <summary>
        ''' Destroyed counts, split into non-foreign and foreign. This is the last block, and no
        ''' separator is declared after it.
        ''' </summary>
        Public Shared Property TotalDestroyedNonForeignAssetCount As GridColumn
        Public Shared Property TotalDestroyedForeignAssetCount As GridColumn

    End Structure

    ''' <summary>
    ''' Order matters in two places here. All grid columns are assigned before the grid is built,
    ''' and the tab strip exists before its key handlers are attached.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Stored first, though only the constructor's last statement reads it. Because the field
        ' is ReadOnly, the constructor is the only place that can assign it.
        _cfg = configuration
        ' Each leading dot up to the matching End With refers to this instance. The nested With
        ' blocks below switch the dot to one control, and End With returns it to this instance.
        With Me

            ' Fixed title caption. Its size 14 matches the two "Filters" labels; the subtitle uses
            ' 12 and the user info label 8.25.
            .HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Processing Report"}
            ' A yellow subtitle with no caption. It stays blank unless other code sets its text.
            .HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user's name and role are read once here. The label keeps showing the user as of
            ' when the screen was built. AutoSize is off so the label keeps its laid-out width,
            ' with the text at its top right.
            .HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            ' Used while the filter panel is expanded. The next label is its collapsed
            ' counterpart.
            .FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Same caption as the expanded label, drawn vertically. Each panel state has its own
            ' label.
            .FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The filter panel buttons use the same 29 height as the export buttons. Date pickers
            ' and combo boxes use 23.
            .FilterPanelCollapseButton = New Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            ' Pairs with the "<<" collapse button above. It is 29 high, the same as every button
            ' this constructor creates.
            .FilterPanelExpandButton = New Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' The & before F makes F the access key, and the caption displays as "Filter".
            .FilterPanelFilterButton = New Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            ' The & sits before l, so l is the key and the caption still displays as "Clear".
            .FilterPanelClearButton = New Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption. The three-argument FromArgb takes red, green and blue
            ' at full opacity.
            .Filter_ValidationLabel = New Controls.Labels.Label() With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Inside this block the dot means the expanded label rather than this instance, until
            ' End With.
            With .FilterPanelExpandedFilterLabel
                ' Set to ReadOnly at design permission level. The same is done for every filter
                ' control and filter label below.
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Gets the same design-level ReadOnly as the expanded label. The setting lives on the
            ' nested ControlPermissions object, so it is set here rather than in the object
            ' initialiser.
            With .FilterPanelCollapsedFilterLabel
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' The validation label is the last of the three panel labels set to ReadOnly. The
            ' three header labels and the four panel buttons get no permission setting in this
            ' class.
            With .Filter_ValidationLabel
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With


            ' The tab's Name is the key string that is passed again to the TabStrip at the end of
            ' the With block. Its Caption, "Processing Data", is the text the user sees.
            .SalesOrderLine_ProcessingSummaryTab = New Layout.Tabs.Tab() With {.Name = "SalesOrderLine_ProcessingSummary", .Caption = "Processing Data"}
            With .SalesOrderLine_ProcessingSummaryTab
                ' The tab, each export button, each visible column and the grid all name the
                ' "Client Reports" group. Renaming it in one place without the others would put
                ' parts of this screen under a different group.
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With
            ' The access keys across this screen are F, l, a, B, P, w, d, n and k, all distinct. A
            ' new caption should use an unused letter, or two buttons would share a shortcut.
            .ExportSalesOrderLine_ProcessingButton = New Controls.Buttons.Button() With {.Caption = "Export Processing D&ata", .Name = "ExportSalesOrderLine_Processing", .Height = 29, .IsDataAction = False}
            ' A VB object initialiser can only assign members of the new object directly.
            ' SecurityGroup sits on the nested ControlPermissions object, so every export button
            ' sets it in a separate With block after creation.
            With .ExportSalesOrderLine_ProcessingButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' In a caption a single & marks the access key and && shows a literal ampersand. This
            ' one reads "Scan & Sort Breakdown" with B as its key.
            .ExportSalesOrderLine_CheckedInBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Scan && Sort &Breakdown", .Name = "ExportSalesOrderLine_CheckedInBreakdown", .Height = 29, .IsDataAction = False}
            ' Without this block, this class never assigns the button's security group.
            With .ExportSalesOrderLine_CheckedInBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' Access key P. The caption has no &&, so apart from removing the & it displays as
            ' written: "Check In Photo Breakdown".
            .ExportSalesOrderLine_CheckInPhotoBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Check In &Photo Breakdown", .Name = "ExportSalesOrderLine_CheckInPhotoBreakdown", .Height = 29, .IsDataAction = False}
            With .ExportSalesOrderLine_CheckInPhotoBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' The & falls on w, the last letter of "Breakdown", giving key w. B is already the
            ' Scan & Sort button's key and k the Destruction button's.
            .ExportSalesOrderLine_StockCageReSortBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Stocktake Breakdo&wn", .Name = "ExportSalesOrderLine_StockCageReSortBreakdown", .Height = 29, .IsDataAction = False}
            With .ExportSalesOrderLine_StockCageReSortBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' The & falls on d in "Breakdown", giving key d. P, taken by the photo button, is not
            ' used again here.
            .ExportSalesOrderLine_ProcessingBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Processing Break&down", .Name = "ExportSalesOrderLine_ProcessingBreakdown", .Height = 29, .IsDataAction = False}
            With .ExportSalesOrderLine_ProcessingBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' The & falls before n, the last letter of "Foreign", so n is the key for this button.
            .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Foreig&n Breakdown", .Name = "ExportSalesOrderLine_ForeignAssetDecisionBreakdown", .Height = 29, .IsDataAction = False}
            With .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' k is the last of the nine keys. This button's Name and caption agree, unlike the
            ' stocktake button's.
            .ExportSalesOrderLine_DestructionBreakdownButton = New Controls.Buttons.Button() With {.Caption = "Destruction Brea&kdown", .Name = "ExportSalesOrderLine_DestructionBreakdown", .Height = 29, .IsDataAction = False}
            With .ExportSalesOrderLine_DestructionBreakdownButton
                .ControlPermissions.SecurityGroup = "Client Reports"
            End With

            ' The display format is day-first. The bounds are given as strings, and 01/01 means 1
            ' January whether day or month is read first, so both read the same either way. The
            ' allowed range runs from 1 January 1900 to 1 January 2050.
            .DateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}

            With .DateFromFilterDatePicker
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' The " *" marks a required field and matches IsRequired on the picker. The date pair
            ' and the consignment client are the only required filters, and only their labels
            ' carry the asterisk.
            .DateFromFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date From: *"}

            With .DateFromFilterDatePicker_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Same format, bounds, height and required flag as Date From. A date of 31/12/2049
            ' lies inside the bounds, while 02/01/2050 lies past MaxValue, which is 1 January
            ' 2050.
            .DateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}

            With .DateToFilterDatePicker
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Filter labels get IsFilterLabel and white text but no Font. They keep the label's
            ' own default font, unlike the header and panel labels above, which each set one
            ' through GetFont.
            .DateToFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date To: *"}

            With .DateToFilterDatePicker_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Required, like both date pickers, and its label adds " *" to show it.
            .ConsignmentClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}

            With .ConsignmentClientIDFilterComboBox
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' The asterisk is kept in step with IsRequired by hand. Making this combo optional
            ' means removing both IsRequired on the combo and the " *" in this caption.
            .ConsignmentClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}

            With .ConsignmentClientIDFilterComboBox_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Optional filter: it has no IsRequired and its label has no asterisk. The same holds
            ' for the contract, asset type and model filters below.
            .ServiceTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ServiceTypeIDFilterComboBox", .IsFilter = True, .Height = 23}

            With .ServiceTypeIDFilterComboBox
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' No asterisk, so this is an optional filter. Every filter label caption ends its text
            ' with a colon, whether or not the filter is required.
            .ServiceTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Type:"}

            With .ServiceTypeIDFilterComboBox_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Service contract combo. Its Name, like every filter input's, equals its property
            ' name, so the Name strings must be updated when a property is renamed.
            .ServiceContractIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}

            With .ServiceContractIDFilterComboBox
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            .ServiceContractIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}

            With .ServiceContractIDFilterComboBox_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Asset type combo. It has IsFilter and height 23 but neither IsRequired nor a data
            ' source.
            .AssetTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}

            With .AssetTypeIDFilterComboBox
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            .AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}

            With .AssetTypeIDFilterComboBox_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' Model combo, the last filter control. The filters are created in the same order as
            ' their property declarations, from Date From through Model.
            .AssetModelIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}

            With .AssetModelIDFilterComboBox
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            .AssetModelIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}

            With .AssetModelIDFilterComboBox_Label
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            End With

            ' The six COLUMN_ entries are hidden indicator columns. Each is named by a literal
            ' string equal to its property name. Only the error button has a width (21) and a left
            ' pin; the others take defaults.
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Indicator, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The indicator columns pass Nothing as header text and ColumnSummaryType.None, so
            ' none of the six shows a caption or a total.
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Indicator, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Indicator, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Indicator, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The 21 width and left pin are set although the column is Hidden. Shown, it would be
            ' pinned at the left edge along with the type and model name columns.
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Indicator, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Indicator, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns are hidden and have no summary, although they share the count
            ' columns' type. Each row carries its keys without them being shown or totalled.
            SalesOrderLine_ProcessingSummaryGrid_Columns.AssetModelID = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.ASSETMODELID, ColumnType.NumberMultiValue20ColSum_NumberInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.ASSETTYPEID, ColumnType.NumberMultiValue20ColSum_NumberInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column and the grid's third argument both use the CONSIGNMENTCLIENTID constant,
            ' so renaming that field in the list's Fields changes both together.
            SalesOrderLine_ProcessingSummaryGrid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.CONSIGNMENTCLIENTID, ColumnType.NumberMultiValue20ColSum_NumberInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.SERVICECONTRACTID, ColumnType.NumberMultiValue20ColSum_NumberInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.ServiceTypeID = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.SERVICETYPEID, ColumnType.NumberMultiValue20ColSum_NumberInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned left so asset type and model stay visible while scrolling across the long run
            ' of count columns. These two name columns use the Indicator type, unlike the numeric
            ' count columns beside them.
            SalesOrderLine_ProcessingSummaryGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.ASSETTYPENAME, ColumnType.Indicator, "Asset" & vbNewLine & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "Model" is a single line, while the type header uses vbNewLine to split "Asset" and
            ' "Type" over two lines.
            SalesOrderLine_ProcessingSummaryGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.ASSETMODELNAME, ColumnType.Indicator, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator is pinned left along with the type and model name columns, so it
            ' closes the pinned block. The count columns to its right scroll while the names stay
            ' in view. Later separators are not pinned.
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107025 = New GridColumn("PostSeparator107025", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Every count column follows one pattern: width 60, right-aligned, a Sum summary and
            ' the standard "n0" format. That format groups thousands and drops decimals, so 12345
            ' shows as "12,345" under an English culture. Headers put the stage name and the
            ' measure on two lines with vbNewLine.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalNoOfCaps = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALNOOFCAPS, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Caps Applied", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The third argument is the header text, made of the stage name, then vbNewLine, then
            ' the measure. This header places "Scan & Sortation" above "Reverse Repair". The
            ' "Client Reports" group appears in the fourteenth argument of every visible column.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalReverseRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALREVERSEREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & " Reverse Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Sum totals each column over its rows. With three rows of 1200, 340 and 5, the
            ' summary is 1545, and "n0" shows it as "1,545".
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleanAtCheckInCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANATCHECKINCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Cleaned At Check In", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalRepairAtCheckInCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALREPAIRATCHECKINCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Non-Separation Repair At Check In", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalAllCheckedInExceptForeignAsset = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALALLCHECKEDINEXCEPTFOREIGNASSET, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Expected or Additional Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The foreign asset count for this stage. It is a separate field from
            ' TOTALFOREIGNASSETCONFIRMEDCOUNT, which appears later in the foreign asset block.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalOriginalForeignAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALORIGINALFOREIGNASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Foreign Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Total Assets reads its own TOTALCHECKEDINASSETCOUNT field. The columns beside it are
            ' not combined to produce it here.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCheckedInAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCHECKEDINASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Scan & Sortation" & vbNewLine & "Total Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Separators have width 5 and no summary. Each name string repeats its property name,
            ' so keep the two equal when renaming one.
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107031 = New GridColumn("PostSeparator107031", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Photo count column. Its header begins "Asset Check In" rather than "Scan &
            ' Sortation", which marks it as a separate block from the seven before it.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCheckInPhotoCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCHECKINPHOTOCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Asset Check In" & vbNewLine & "Photo Taken", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator119065 = New GridColumn("PostSeparator119065", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Stocktake assets. This block and the next column each put a different stage name on
            ' the first header line: "Stocktake" here and "Dispatch" next.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalStocktakeAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALSTOCKTAKEASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Stocktake" & vbNewLine & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalDispatchPickCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALDISPATCHPICKCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Dispatch" & vbNewLine & "Picks", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This separator closes the stocktake and dispatch block. The five test stages follow
            ' it, each closed by a separator of its own.
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator134343 = New GridColumn("PostSeparator134343", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each test stage gets five columns in the same order: passed without repair, passed
            ' with repair, non-critical failure, critical failure, processed. A new stage should
            ' follow the same order so the groups line up across the grid.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalVisualTestPassCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTPASSCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Visual Test" & vbNewLine & "Passed Without Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Field constants follow one pattern per stage, such as
            ' TOTALVISUALTESTPASSAFTERREPAIRCOUNT for "Passed With Repair". A new stage needs five
            ' such constants in SalesOrderLine_ProcessingSummaryList.Fields and five matching
            ' properties in the structure.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalVisualTestPassAfterRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTPASSAFTERREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Visual Test" & vbNewLine & "Passed With Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalVisualTestFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Visual Test" & vbNewLine & "Non-Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalVisualTestCriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTCRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Visual Test" & vbNewLine & "Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' "Processed" closes every stage. A five-column stage takes 5 × 60 = 300 of width, and
            ' the separator after it adds 5, giving 305.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalVisualTestCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Visual Test" & vbNewLine & "Processed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107059 = New GridColumn("PostSeparator107059", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The functional test stage repeats the visual test block, with "Functional Test" as
            ' the first header line.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalFunctionalTestPassCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTPASSCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Functional Test" & vbNewLine & "Passed Without Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalFunctionalTestPassAfterRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTPASSAFTERREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Functional Test" & vbNewLine & "Passed With Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalFunctionalTestFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Functional Test" & vbNewLine & "Non-Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalFunctionalTestCriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTCRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Functional Test" & vbNewLine & "Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalFunctionalTestCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Functional Test" & vbNewLine & "Processed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107039 = New GridColumn("PostSeparator107039", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header says "Load/Soundness Test" while the fields say LOADTEST. The header text
            ' and the field names are set apart and need not match.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalLoadTestPassCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTPASSCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Load/Soundness Test" & vbNewLine & "Passed Without Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalLoadTestPassAfterRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTPASSAFTERREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Load/Soundness Test" & vbNewLine & "Passed With Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalLoadTestFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Load/Soundness Test" & vbNewLine & "Non-Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalLoadTestCriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTCRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Load/Soundness Test" & vbNewLine & "Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalLoadTestCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Load/Soundness Test" & vbNewLine & "Processed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107044 = New GridColumn("PostSeparator107044", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The cleaning stage headers say "Cleaning", while its fields and properties say
            ' CleaningCheckTest.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleaningCheckTestPassCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTPASSCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Cleaning" & vbNewLine & "Passed Without Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleaningCheckTestPassAfterRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTPASSAFTERREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Cleaning" & vbNewLine & "Passed With Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleaningCheckTestFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Cleaning" & vbNewLine & "Non-Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleaningCheckTestCriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTCRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Cleaning" & vbNewLine & "Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalCleaningCheckTestCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Cleaning" & vbNewLine & "Processed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107054 = New GridColumn("PostSeparator107054", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Packing is the fifth and last test stage. PostSeparator107049 separates it from the
            ' outcome block.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalPackingTestPassCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTPASSCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Packing" & vbNewLine & "Passed Without Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalPackingTestPassAfterRepairCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTPASSAFTERREPAIRCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Packing" & vbNewLine & "Passed With Repair", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalPackingTestFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Packing" & vbNewLine & "Non-Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalPackingTestCriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTCRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Packing" & vbNewLine & "Critical Failure", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalPackingTestCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Packing" & vbNewLine & "Processed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator107049 = New GridColumn("PostSeparator107049", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' First outcome column. Its header, "Without Critical Fail", pairs with
            ' CriticalFailCount's "With Critical Fail" two columns later.
            SalesOrderLine_ProcessingSummaryGrid_Columns.ProcessingCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.PROCESSINGCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Completed Processing" & vbNewLine & "Without Critical Fail", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This header breaks inside the phrase, with "Fail No of Pallets Not Dispatched" on
            ' the second line. Any change to the wording has to move the vbNewLine along with it.
            SalesOrderLine_ProcessingSummaryGrid_Columns.ProcessingCompleteStockLocationCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.PROCESSINGCOMPLETESTOCKLOCATIONCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Completed Processing Without Critical" & vbNewLine & "Fail No of Pallets Not Dispatched", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.CriticalFailCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.CRITICALFAILCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Completed Processing" & vbNewLine & "With Critical Fail", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Counts assets dispatched or transferred before processing was complete. It is the
            ' last column before PostSeparator110190.
            SalesOrderLine_ProcessingSummaryGrid_Columns.DispatchedOrTransferredBeforeProcessingCompleteCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.DISPATCHEDORTRANSFERREDBEFOREPROCESSINGCOMPLETECOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Dispatched/Transferred" & vbNewLine & "Before Processing Complete", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator110190 = New GridColumn("PostSeparator110190", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' First of the two foreign asset columns. Its header reads "Added At Check In" over
            ' "Ex-Foreign Asset".
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalAddedAtCheckInExForeignAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALADDEDATCHECKINEXFOREIGNASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Added At Check In" & vbNewLine & "Ex-Foreign Asset", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalForeignAssetConfirmedCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALFOREIGNASSETCONFIRMEDCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Foreign Asset" & vbNewLine & "Confirmed", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderLine_ProcessingSummaryGrid_Columns.PostSeparator125845 = New GridColumn("PostSeparator125845", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The destroyed columns put a parenthesised qualifier on the second header line to
            ' tell non-foreign assets from foreign ones.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalDestroyedNonForeignAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALDESTROYEDNONFOREIGNASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Destroyed" & vbNewLine & "(Non-Foreign Assets)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The last column assigned and the last declared. No separator is assigned after it,
            ' so the destroyed pair ends the sequence.
            SalesOrderLine_ProcessingSummaryGrid_Columns.TotalDestroyedForeignAssetCount = New GridColumn(SalesOrderLine_ProcessingSummaryList.Fields.TOTALDESTROYEDFOREIGNASSETCOUNT, ColumnType.NumberMultiValue20ColSum_NumberInteger, "Destroyed" & vbNewLine & "(Foreign Assets)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The grid receives only the structure's type, not column objects. The columns it can
            ' reach through that type are the shared properties assigned above. Every one of them
            ' is set before this line, so any new column must also be assigned above it.
            .SalesOrderLine_ProcessingSummaryGrid = New Grid("SalesOrderLine_ProcessingSummaryGrid", GetType(SalesOrderLine_ProcessingSummaryGrid_Columns), SalesOrderLine_ProcessingSummaryList.Fields.CONSIGNMENTCLIENTID, Security.PermissionType.ReadOnly, False, False, False, False, False, False, "Client Reports", False, Nothing, Nothing, Nothing, False, False)
            ' The second argument names the same tab as its Name set above. Keep the two strings
            ' equal when renaming. The strip holds this single tab.
            .Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({.SalesOrderLine_ProcessingSummaryTab}), "SalesOrderLine_ProcessingSummary")
        End With

        ' Called after the With block so Tabs already exists. It uses the configuration kept in
        ' _cfg.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

End Class


End Namespace
