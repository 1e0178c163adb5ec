' Builds every control of the Repat Assets Breakdown list screen in one constructor and exposes
' each one as a property through IFields. The controls are the header labels, the collapsible
' filter panel, one filter input and caption label per filterable field, an export button, a
' single grid tab, and the grid with its column definitions. Nothing here loads data or handles
' events; each control only gets its caption, size and permission settings. Grid columns are
' shared properties of the nested Grid_Columns structure, so they are filled in first, and the
' Grid and TabStrip are created last from them. Two blocks keyed on the application instance set
' the return-reason filter and the return-reason column separately.
Imports RalnoRo.WinForms.Base.Events
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Tools.Panels
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers


Namespace SalesOrderLine_RepatBreakdown.List
''' <summary>
''' Every property except AppScreenID starts as Nothing and is assigned in the constructor.
''' SalesOrderID is the exception: the constructor never sets it.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Members"
    ''' <summary>
    ''' Set only in the constructor because it is ReadOnly. Its one use in this class is at the end
    ''' of construction, where it is cast and handed to the TabStrip to turn on custom key handling.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Public Properties"

#Region "Header"
    ''' <summary>
    ''' The title and user-info captions are fixed at construction. The subtitle gets a font and a
    ''' yellow colour but no caption, so it shows no text until one is assigned.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label
#End Region

#Region "Filters"
    ''' <summary>
    ''' These controls belong to the filter panel frame, not to any single field. The expanded and
    ''' collapsed labels share a caption and font, and the &lt;&lt; and &gt;&gt; buttons pair with
    ''' them.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' Created with an empty caption and its own RGB colour, so it shows nothing until a message is
    ''' written to it.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label
#End Region


    ''' <summary>
    ''' Set by the property initializer, which runs before the constructor body. Because it is
    ''' Integer?, callers can later change it or clear it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5592
    ''' <summary>
    ''' Ends up holding only GridTab. It is built on the last lines of the constructor, after the
    ''' grid exists.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property ExportReportButton As Button

    ''' <summary>
    ''' Each filterable field has an input control plus a matching _Label property for its caption.
    ''' The input's Name is set to the same text as its property name. IsFilter and IsFilterLabel
    ''' mark the two halves of each pair.
    ''' </summary>
    Public Property CompositeOwnerClientIDFilterComboBox As ComboBox
    Public Property CompositeOwnerClientIDFilterComboBox_Label As Label
    Public Property RepatAssetStatusIDFilterComboBox As ComboBox
    Public Property RepatAssetStatusIDFilterComboBox_Label As Label
    Public Property ReturnReasonIDFilterComboBox As ComboBox
    Public Property ReturnReasonIDFilterComboBox_Label As Label
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    Public Property ModelGroupIDFilterComboBox As ComboBox
    Public Property ModelGroupIDFilterComboBox_Label As Label
    Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
    Public Property AssetSerialNoFilterTextBox_Label As Label
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The sales-order filter has four parts: a free-text box, a &gt;&gt; button, a caption label,
    ''' and the nullable SalesOrderID value declared next to them.
    ''' </summary>
    Public Property SalesOrderIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Nothing in this class assigns it, so it stays Nothing until set from outside. It is
    ''' independent of whatever text the selector box holds.
    ''' </summary>
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderIDFilterSelector_Button As Button
    Public Property SalesOrderIDFilterSelector_Label As Label
    ''' <summary>
    ''' The From and To pickers are configured identically apart from Name and caption. A change to
    ''' format or bounds on one should be mirrored on the other.
    ''' </summary>
    Public Property DestructionApprovedFromDateFilterDatePicker As DatePicker
    Public Property DestructionApprovedFromDateFilterDatePicker_Label As Label
    Public Property DestructionApprovedToDateFilterDatePicker As DatePicker
    Public Property DestructionApprovedToDateFilterDatePicker_Label As Label
    ''' <summary>
    ''' The only data grid on the screen. It is constructed after every Grid_Columns entry has been
    ''' assigned.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region "Structures"

    ''' <summary>
    ''' Every member is Shared, so the structure acts as a typed list of column slots rather than
    ''' per-instance data. The values are common to all Fields objects, and each run of the
    ''' constructor replaces the columns the previous run created. Members are declared in the same
    ''' order the constructor assigns them, which keeps the two lists easy to cross-check.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ members get literal names instead of field constants and are all created
        ''' Hidden.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' AssetID through TrafficLightID are Hidden key and flag columns. HasDispatchOrderID is
        ''' also passed to the dispatch-order menu item of GridDropdownButton.
        ''' </summary>
        Public Shared Property AssetID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property CompositeOwnerClientID As GridColumn
        Public Shared Property ConsignmentClientID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property HasDispatchOrderID As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property ModelGroupID As GridColumn
        Public Shared Property RepatAssetStatusID As GridColumn
        Public Shared Property ReturnReasonID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        ''' <summary>
        ''' Visible data columns start here. The PostSeparator and PreSeparator members are spacer
        ''' columns of ColumnType.Separator with no data field behind them.
        ''' </summary>
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property PostSeparator124991 As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property StockLocationStockLocationName As GridColumn
        Public Shared Property HandlingUnitStockLocationName As GridColumn
        Public Shared Property StockLocationName As GridColumn
        Public Shared Property CompositeOwnerClientName As GridColumn
        Public Shared Property RepatAssetStatusName As GridColumn
        Public Shared Property ReturnReasonName As GridColumn
        Public Shared Property RepatSuggestedOwnerEmailSentDateTime As GridColumn
        Public Shared Property RepatAllOwnerEmailSentDateTime As GridColumn
        Public Shared Property PreSeparator125015 As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property OriginatorClientName As GridColumn
        Public Shared Property CompositeDeliveryDate As GridColumn
        Public Shared Property PostSeparator124996 As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ModelGroupName As GridColumn
        Public Shared Property ManufacturerName As GridColumn
        Public Shared Property ModuleSerialNo As GridColumn
        Public Shared Property BadgeClientName As GridColumn
        Public Shared Property LabelClientName As GridColumn
        Public Shared Property ManufacturerSerialNo As GridColumn
        Public Shared Property ManufactureYear As GridColumn
        Public Shared Property PostSeparator125002 As GridColumn
        Public Shared Property DispatchApprovedDateTime As GridColumn
        Public Shared Property DestructionApprovedDateTime As GridColumn
        ''' <summary>
        ''' Pinned to the right and assigned last. Its menu items reference HasDispatchOrderID,
        ''' which therefore has to exist first.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds controls in a fixed order: header, filter panel, tab and export button, per-field
    ''' filters, shared grid columns, the Grid, then the TabStrip. The Grid and TabStrip come last
    ''' because they receive objects built earlier: the Grid_Columns type and GridTab.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

#Region "Header"
        ' GetFont takes a point size. Here 14 matches the two Filters labels, the subtitle uses
        ' 12, and the user-info label uses 8.25.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Repat Assets Breakdown"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The text is concatenated once from WFSV.CurrentUser when Fields is built, so later
        ' changes to those values do not show. With AutoSize off and TopRight alignment, the text
        ' sits at the top-right of whatever width the label is given instead of resizing the
        ' label.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }
#End Region

#Region "Filters"
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' Same caption, font and colour as the expanded label; only the vertical text orientation
        ' differs.
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' Both panel-state buttons and the Filter and Clear buttons share height 29, as does the
        ' export button. The per-field inputs use 23.
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' The ampersand marks the next letter as the access key, following the WinForms
        ' convention. &Filter, C&lear and E&xport to Excel therefore answer to Alt+F, Alt+L and
        ' Alt+X. A new caption reusing one of those letters would make the shortcut ambiguous.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
#End Region

        ' The three panel labels get DesignPermissionType None, the value most filter inputs and
        ' labels below also receive. The panel buttons are given no permission setting at all.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

#Region "Tab "
        ' The Name "Grid" matches the second argument passed to the TabStrip at the end of the
        ' constructor. A rename has to change both strings to keep them matching.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Repat Assets Breakdown"}

        ' "Asset Repatriation" recurs on the export button, the Grid and every visible
        ' non-separator column. The two exceptions are DestructionApprovedDateTime, which uses
        ' Destruction Approval, and GridDropdownButton, which uses Universal Full Access.
        GridTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

        ' IsDataAction is explicitly False here. Unlike the panel buttons, this button also gets a
        ' Name and a security group.
        ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
#End Region

        ' The combos are created with only a Name, IsFilter and height 23; no items are loaded
        ' into them here. All seven combos follow the same four-line pattern.
        CompositeOwnerClientIDFilterComboBox = New ComboBox() With {.Name = "CompositeOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        CompositeOwnerClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner (or Suggested):"}
        CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        RepatAssetStatusIDFilterComboBox = New ComboBox() With {.Name = "RepatAssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        RepatAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        RepatAssetStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Status:"}
        RepatAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ReturnReasonIDFilterComboBox = New ComboBox() With {.Name = "ReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
        ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' This only applies to the TalreVia instance. The Return Reason grid column gets a
        ' different instance rule (Hidden) further down.
        If APSV.AppInstance = DBAppInstance.TalreVia Then
            ' Only the instance permission is changed in this branch. The DesignPermissionType
            ' None set just above stays in force in every instance.
            ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.View
        End If
        ReturnReasonIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Return Reason:"}
        ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ModelGroupIDFilterComboBox = New ComboBox() With {.Name = "ModelGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ModelGroupIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model Group:"}
        ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' A NonMaskedTextBox rather than a combo, so the serial number filter takes typed text.
        ' Otherwise it is set up like the combos.
        AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
        AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        AssetSerialNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
        AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' Unlike the other filter inputs, the selector and its label get DesignPermissionType View
        ' rather than None. The >> button next to it gets neither a permission setting nor a Name.
        SalesOrderIDFilterSelector = New NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.View
        ' The caption reads Consignment Order although the controls and field are named
        ' SalesOrder. The SalesOrderNo grid header uses the same Consignment Order wording.
        SalesOrderIDFilterSelector_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
        SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        SalesOrderIDFilterSelector_Button = New Button() With {.Caption = ">>"}

        ' The format dd/MM/yyyy shows a two-digit day before a two-digit month and a four-digit
        ' year. This differs from the dd MMM yyyy style used in the grid's date columns.
        DestructionApprovedFromDateFilterDatePicker = New DatePicker() With {.Name = "DestructionApprovedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DestructionApprovedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
        DestructionApprovedFromDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destruction Approved Date From:"}
        DestructionApprovedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' Identical to the From picker apart from Name and caption.
        DestructionApprovedToDateFilterDatePicker = New DatePicker() With {.Name = "DestructionApprovedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DestructionApprovedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
        DestructionApprovedToDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destruction Approved Date To:"}
        DestructionApprovedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

#Region "Grid"
        ' Bookkeeping columns take literal names instead of SalesOrderLine_RepatList.Fields
        ' constants, so none of them maps to a field of that class. All six are String and Hidden.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only bookkeeping column with a value in the fourth argument (21) and pinned Left.
        ' Every other column is unpinned.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Every filter combo has a Hidden ID column here with the same stem:
        ' CompositeOwnerClientID, RepatAssetStatusID, ReturnReasonID, AssetTypeID, ModelGroupID,
        ' LocationID and ConsignmentClientID. SalesOrderID pairs with the selector.
        Grid_Columns.AssetID = New GridColumn(SalesOrderLine_RepatList.Fields.ASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_RepatList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeOwnerClientID = New GridColumn(SalesOrderLine_RepatList.Fields.COMPOSITEOWNERCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_RepatList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderID = New GridColumn(SalesOrderLine_RepatList.Fields.DISPATCHORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only Boolean column. The dispatch-order menu item reads
        ' Grid_Columns.HasDispatchOrderID when the dropdown list is built. This assignment must
        ' therefore stay above that line, or the item would receive Nothing.
        Grid_Columns.HasDispatchOrderID = New GridColumn(SalesOrderLine_RepatList.Fields.HASDISPATCHORDERID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(SalesOrderLine_RepatList.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ModelGroupID = New GridColumn(SalesOrderLine_RepatList.Fields.MODELGROUPID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RepatAssetStatusID = New GridColumn(SalesOrderLine_RepatList.Fields.REPATASSETSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ReturnReasonID = New GridColumn(SalesOrderLine_RepatList.Fields.RETURNREASONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_RepatList.Fields.SALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same SALESORDERLINEID constant is also passed to the Grid constructor as its third
        ' argument.
        Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_RepatList.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_RepatList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first visible column, pinned Left with the View permission. Across every column
        ' here, at most one of the fourth and eleventh arguments is non-Nothing. Text columns like
        ' this one set the eleventh (25), while fixed-format columns set the fourth instead.
        Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_RepatList.Fields.AssetSerialNo, ColumnType.String, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned Left together with the serial number. It is the only pinned separator; the other
        ' two PostSeparators and the PreSeparator are unpinned, and all four use 5 in the fourth
        ' argument.
        Grid_Columns.PostSeparator124991 = New GridColumn("PostSeparator124991", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationName = New GridColumn(SalesOrderLine_RepatList.Fields.LocationName, ColumnType.String, "Location", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLocationStockLocationName = New GridColumn(SalesOrderLine_RepatList.Fields.StockLocationStockLocationName, ColumnType.String, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HandlingUnitStockLocationName = New GridColumn(SalesOrderLine_RepatList.Fields.HandlingUnitStockLocationName, ColumnType.String, "Handling Unit", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shows the StockLocationName field under the heading Stock Item Ref. The heading Stock
        ' Location belongs to StockLocationStockLocationName two lines up.
        Grid_Columns.StockLocationName = New GridColumn(SalesOrderLine_RepatList.Fields.StockLocationName, ColumnType.String, "Stock Item Ref", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 75, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header text onto two lines. The same device is used on most multi-word
        ' headers below.
        Grid_Columns.CompositeOwnerClientName = New GridColumn(SalesOrderLine_RepatList.Fields.CompositeOwnerClientName, ColumnType.String, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RepatAssetStatusName = New GridColumn(SalesOrderLine_RepatList.Fields.RepatAssetStatusName, ColumnType.String, "Repat" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 40, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ReturnReasonName = New GridColumn(SalesOrderLine_RepatList.Fields.ReturnReasonName, ColumnType.String, "Return" & vbCrLf & "Reason", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' For the TalreVia instance this hides the Return Reason column, while the Return Reason
        ' filter set up in the matching block above gets View. The filter and the column are
        ' governed separately.
        If APSV.AppInstance = DBAppInstance.TalreVia Then
            Grid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
        End If
        ' Declared as ColumnType.String yet given two identical date-time format strings and
        ' centre alignment. The same pattern, with 140 in the fourth argument, repeats on the
        ' other three date-time columns. HH is the 24-hour clock, and MMM is the abbreviated month
        ' name, whose text follows the current culture.
        Grid_Columns.RepatSuggestedOwnerEmailSentDateTime = New GridColumn(SalesOrderLine_RepatList.Fields.RepatSuggestedOwnerEmailSentDateTime, ColumnType.String, "Suggested Owner" & vbCrLf & "Email Sent Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Matches the column above except for its field and its header text.
        Grid_Columns.RepatAllOwnerEmailSentDateTime = New GridColumn(SalesOrderLine_RepatList.Fields.RepatAllOwnerEmailSentDateTime, ColumnType.String, "Industry List" & vbCrLf & "Email Sent Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Unpinned spacer placed between the two email date-time columns and the consignment
        ' columns.
        Grid_Columns.PreSeparator125015 = New GridColumn("PreSeparator125015", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatList.Fields.ConsignmentClientName, ColumnType.String, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The format "################0" prints the integer with no group separators and a 0 for
        ' zero. So 12345 shows as 12345, not 12,345, and 0 shows as 0. "d0" asks for at least zero
        ' digits, so no padding is added either.
        Grid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_RepatList.Fields.SalesOrderNo, ColumnType.Integer, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.OriginatorClientName = New GridColumn(SalesOrderLine_RepatList.Fields.OriginatorClientName, ColumnType.String, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Date only, with no time part, which is why its fourth argument is 90 rather than the 140
        ' used by the date-time columns.
        Grid_Columns.CompositeDeliveryDate = New GridColumn(SalesOrderLine_RepatList.Fields.CompositeDeliveryDate, ColumnType.String, "Arrival" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.PostSeparator124996 = New GridColumn("PostSeparator124996", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatList.Fields.AssetTypeName, ColumnType.String, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_RepatList.Fields.AssetModelName, ColumnType.String, "Model", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ModelGroupName = New GridColumn(SalesOrderLine_RepatList.Fields.ModelGroupName, ColumnType.String, "Model Group", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_RepatList.Fields.ManufacturerName, ColumnType.String, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ModuleSerialNo = New GridColumn(SalesOrderLine_RepatList.Fields.ModuleSerialNo, ColumnType.String, "Module" & vbCrLf & "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 20, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_RepatList.Fields.BadgeClientName, ColumnType.String, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_RepatList.Fields.LabelClientName, ColumnType.String, "Label", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ManufacturerSerialNo field is headed Manufacturer Serial GUID.
        Grid_Columns.ManufacturerSerialNo = New GridColumn(SalesOrderLine_RepatList.Fields.ManufacturerSerialNo, ColumnType.String, "Manufacturer" & vbCrLf & "Serial GUID", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses the same two integer formats and right alignment as SalesOrderNo. A value of 1234
        ' therefore appears as 1234, without a thousands separator.
        Grid_Columns.ManufactureYear = New GridColumn(SalesOrderLine_RepatList.Fields.ManufactureYear, ColumnType.Integer, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.PostSeparator125002 = New GridColumn("PostSeparator125002", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchApprovedDateTime = New GridColumn(SalesOrderLine_RepatList.Fields.DispatchApprovedDateTime, ColumnType.String, "Dispatch" & vbCrLf & "Approved Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The only data column whose security group is Destruction Approval rather than Asset
        ' Repatriation.
        Grid_Columns.DestructionApprovedDateTime = New GridColumn(SalesOrderLine_RepatList.Fields.DestructionApprovedDateTime, ColumnType.String, "Destruction" & vbCrLf & "Approved Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' A DropDown column pinned Right, with the None permission and the Universal Full Access
        ' group, offering three menu items. Each item names GridDropdownButton as its parent
        ' column. Only the asset item has True in both flag arguments. Only the dispatch-order
        ' item passes a column as its final argument: HasDispatchOrderID, read at this point,
        ' which is why the column structure is filled before this line.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDown, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {
                                                         New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, True, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                         New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                         New DropDownButtonMenuItem("GRID_EDITDISPATCHORDERBUTTON", "Dispatch Order Details >>", Nothing, "GridDropdownButton", "Dispatch Order Detail", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasDispatchOrderID)}, Nothing, Nothing, Nothing)
        ' SalesOrderLineID serves as the grid's key field. Passing GetType(Grid_Columns) hands the
        ' Grid the type, not instances, so every shared column above is assigned before this call.
        Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_RepatList.Fields.SALESORDERLINEID, PermissionType.None, False, False, True, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)
#End Region

        ' The TabStrip is built from a one-element list holding GridTab. The second argument
        ' "Grid" matches that tab's Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' _cfg is cast to the base framework Configuration type before being passed. This is the
        ' only place the stored configuration is used.
        Tabs.UseCustomKeyHandlers(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
    End Sub

#End Region

End Class
End Namespace
