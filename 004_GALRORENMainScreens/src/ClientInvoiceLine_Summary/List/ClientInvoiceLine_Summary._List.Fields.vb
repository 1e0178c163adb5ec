' Builds every control, column and menu item for the invoiceable-activity summary list screen and
' exposes them through public properties so other code can lay them out and wire them up. The
' constructor holds all of the logic. It fills the header, filter-panel, action and filter
' properties first. It then assigns the shared column definitions in Grid_Columns, creates the
' Grid from that structure's type, and finally builds a one-tab TabStrip. Because the column
' definitions are Shared, every instance writes to the same set, and the most recently constructed
' instance's columns are the ones left in place. Permissions are only recorded here, as
' security-group strings and PermissionType values on each control and column.
Option Strict On
Option Explicit On

Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Primitives

Imports GALROREN.Common

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoiceLine_Summary.List

''' <summary>
''' The class has no behaviour beyond its constructor. Every property has a public setter, so
''' outside code can replace any control after construction and then sees its own object instead of
''' the one configured below.
''' </summary>
Public Class Fields
    Implements WinForms.Interfaces.IFields

    ''' <summary>
    ''' Stored only so the constructor can pass it to Tabs.UseCustomKeyHandlers; no other member in
    ''' this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Header"
    ''' <summary>
    ''' The title gets a fixed caption, the subtitle is created with no caption, and the user-info
    ''' label is filled from the current user when the object is constructed.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
#End Region

#Region "Filter"
    ''' <summary>
    ''' The four panel buttons are not named and get no design permission. The two "Filters"
    ''' captions and the validation label are the only filter-panel controls given Full design
    ''' permission.
    ''' </summary>
    Public Property FilterPanelClearButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Collapse and expand form a pair with opposite arrow captions. The expanded and collapsed
    ''' captions are likewise a pair that differ only in text orientation.
    ''' </summary>
    Public Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As WinForms.Controls.Labels.Label
#End Region

    ''' <summary>
    ''' Nullable, but the initializer runs before the constructor body. It is therefore never
    ''' Nothing unless other code assigns Nothing to it; the number is used as it stands.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5870

#Region "Layout"
    ''' <summary>
    ''' Tabs stays Nothing until the last statements of the constructor, where it is built from
    ''' GridTab alone.
    ''' </summary>
    Public Property Tabs As WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As WinForms.Layout.Tabs.Tab
#End Region

#Region "Actions"
    ''' <summary>
    ''' Unlike the filter-panel buttons, both action buttons are given a Name. They differ in
    ''' IsDataAction and in the security group assigned to them.
    ''' </summary>
    Public Property RefreshClientInvoiceLineButton As WinForms.Controls.Buttons.Button
    Public Property ExportClientInvoiceLine_SummaryButton As WinForms.Controls.Buttons.Button
#End Region

#Region "Filters"
    ''' <summary>
    ''' Every filter is a control paired with a label property. The client and both processed-date
    ''' filters are the only controls marked IsRequired, which matches the asterisk in their label
    ''' captions.
    ''' </summary>
    Public Property ClientIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property ProcessedFromDateFilterDatePicker As WinForms.Controls.DateTimePickers.DatePicker
    Public Property ProcessedFromDateFilterDatePicker_Label As WinForms.Controls.Labels.Label

    Public Property ProcessedToDateFilterDatePicker As WinForms.Controls.DateTimePickers.DatePicker
    Public Property ProcessedToDateFilterDatePicker_Label As WinForms.Controls.Labels.Label

    Public Property InvoiceLineTypeIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property InvoiceLineTypeIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The client invoice filter is the only one built from a text box. It is paired with a
    ''' "&gt;&gt;" button and a separate Integer? property rather than a combo box.
    ''' </summary>
    Public Property ClientInvoiceIDFilterSelector As WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Nothing in this class writes this value. It starts as Nothing and changes only when other
    ''' code assigns it, independently of the text box's contents.
    ''' </summary>
    Public Property ClientInvoiceID As Integer?
    Public Property ClientInvoiceIDFilterSelector_Button As WinForms.Controls.Buttons.Button
    Public Property ClientInvoiceIDFilterSelector_Label As WinForms.Controls.Labels.Label

    Public Property HazardousBatteryConsignmentClientIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property HazardousBatteryConsignmentClientIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property AssetTypeIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property AssetModelIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property SmartMeterGroupIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property SmartMeterGroupIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property HazardGroupIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property HazardGroupIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    Public Property ClientPriceIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientPriceIDFilterComboBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Two separate check boxes with opposite captions. This class sets no link between them, so
    ''' each keeps its own state.
    ''' </summary>
    Public Property HasClientPriceFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasClientPriceFilterCheckBox_Label As WinForms.Controls.Labels.Label

    Public Property HasNoClientPriceFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasNoClientPriceFilterCheckBox_Label As WinForms.Controls.Labels.Label

#End Region

#Region "Grid"
    ''' <summary>
    ''' Shared properties inside a Structure act as one global set of column definitions. The Grid
    ''' receives only GetType(Grid_Columns), not instances, and each Fields constructor overwrites
    ''' every value here. Two screens built from this class therefore share whichever columns were
    ''' assigned last.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The COLUMN_ entries use literal names, TextBoxColumn, PermissionType.Excluded and no
        ''' caption. COLUMN_ERRORBUTTON alone is pinned Left and passes a number (21) in the fourth
        ''' argument.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' ID and flag columns are named from the data-layer field constants, so they carry the
        ''' same names as the summary's data fields. All are Excluded and have no caption.
        ''' </summary>
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientInvoiceID As GridColumn
        Public Shared Property ClientPriceID As GridColumn
        Public Shared Property HasClientPrice As GridColumn
        Public Shared Property HasClientPriceOrFutureProcessedDate As GridColumn
        Public Shared Property HasNoClientPrice As GridColumn
        Public Shared Property HazardGroupID As GridColumn
        Public Shared Property HazardousBatteryConsignmentClientID As GridColumn
        Public Shared Property InvoiceLineTypeID As GridColumn
        Public Shared Property SmartMeterGroupID As GridColumn
        Public Shared Property TrafficLightID As GridColumn

        ''' <summary>
        ''' Display columns from here down are ReadOnly, carry a caption, and name the "Client
        ''' Invoices" group, apart from the separators and the dropdown column.
        ''' </summary>
        Public Shared Property ClientName As GridColumn
        Public Shared Property InvoiceLineTypeName As GridColumn
        Public Shared Property InvoiceRef As GridColumn
        Public Shared Property ClientPriceRef As GridColumn
        Public Shared Property ProcessedDate As GridColumn

        Public Shared Property HazardousBatteryConsignmentClientName As GridColumn
        ''' <summary>
        ''' Separators are SeparatorColumn entries with literal names rather than data-field
        ''' constants, and they sit between the column groups.
        ''' </summary>
        Public Shared Property PreSeparator132105 As GridColumn

        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property SmartMeterGroupName As GridColumn
        Public Shared Property HazardGroupName As GridColumn
        ''' <summary>
        ''' Closes the asset/hazard group before the price and quantity columns.
        ''' </summary>
        Public Shared Property PostSeparator132099 As GridColumn

        ''' <summary>
        ''' The four money and quantity columns are the only DecimalColumn entries that are not
        ''' Excluded. They are right-aligned and pass explicit format strings.
        ''' </summary>
        Public Shared Property ClientPrice As GridColumn
        Public Shared Property MarkupPercent As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property TotalPriceExcVAT As GridColumn
        ''' <summary>
        ''' Opens the right-pinned block of separator, status and dropdown button.
        ''' </summary>
        Public Shared Property PreSeparator136169 As GridColumn

        Public Shared Property ClientInvoiceLineStatusName As GridColumn

        ''' <summary>
        ''' The only column with PermissionType.Full. It holds the two row menu items built in the
        ''' constructor.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    ''' <summary>
    ''' Assigned only after every Grid_Columns property has been set.
    ''' </summary>
    Public Property Grid As Grid

#End Region

    ''' <summary>
    ''' Order matters in two places. HasClientPriceOrFutureProcessedDate is assigned before the
    ''' Client Prices menu item that receives it; moving it later would pass Nothing. Likewise,
    ''' every column is set before the Grid gets the structure's type.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' Kept for the key-handler call at the end of this constructor.
        _cfg = configuration

        ' Header
        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Invoiceable Activity"}
        ' Created without a caption; nothing in this class sets one.
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is concatenated once here, so it is a snapshot of the user's display name
        ' and role at construction. A later change to Settings.WFSV.CurrentUser does not show
        ' until the caption is set again. With display name A and role B, the label reads "A - B".
        Me.HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

        ' Filters
        Me.FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Same text and font as the expanded label, but drawn with vertical orientation.
        Me.FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' Both arrow buttons use the 29 height shared by every panel and action button here.
        Me.FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}

        ' Following the Windows Forms convention, the ampersand marks the next letter as the
        ' access key, so this button uses F and Clear uses L.
        Me.FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}

        ' Uses a different second GetFont argument and a custom yellow colour, so it looks unlike
        ' the white filter labels.
        Me.Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Only these three filter-panel controls receive Full design permission; the panel buttons
        ' keep their default.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' Layout
        Me.GridTab = New WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Invoiceable Activity"}
        ' Security groups are plain strings, so the compiler cannot check them. This tab, the
        ' export button and most columns share "Client Invoices", while refresh uses "Admin".
        Me.GridTab.ControlPermissions.SecurityGroup = "Client Invoices"

        ' Actions
        Me.RefreshClientInvoiceLineButton = New WinForms.Controls.Buttons.Button With {.Caption = "Refresh D&ata", .Name = "RefreshClientInvoiceLine", .Height = 29, .IsDataAction = True}
        ' Refresh is the only button here marked IsDataAction True, and the only one restricted to
        ' "Admin".
        Me.RefreshClientInvoiceLineButton.ControlPermissions.SecurityGroup = "Admin"
        ' Export is marked IsDataAction False and uses the same group as the tab.
        Me.ExportClientInvoiceLine_SummaryButton = New WinForms.Controls.Buttons.Button With {.Caption = "Ex&port to Excel", .Name = "ExportClientInvoiceLine_Summary", .Height = 29, .IsDataAction = False}
        Me.ExportClientInvoiceLine_SummaryButton.ControlPermissions.SecurityGroup = "Client Invoices"

        ' Filters
        Me.ClientIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ' The client filter control and its label both get Full design permission, as do all the
        ' combo-box and check-box filters below.
        Me.ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.ClientIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client: *"}
        Me.ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' CDate parses by the current culture, but because day and month are both 01, each bound
        ' reads as the first of January under either day-first or month-first order. FormatString
        ' shows the day first, then the month, then the four-digit year.
        Me.ProcessedFromDateFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ProcessedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        Me.ProcessedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.ProcessedFromDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Date: *"}
        Me.ProcessedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' Same bounds, format and IsRequired as the from-date picker. This class sets no ordering
        ' between the two pickers.
        Me.ProcessedToDateFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ProcessedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        Me.ProcessedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.ProcessedToDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Date: *"}
        Me.ProcessedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' An optional filter: IsFilter without IsRequired, and a caption with no asterisk. Every
        ' remaining combo box and check box follows this same pattern.
        Me.InvoiceLineTypeIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "InvoiceLineTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.InvoiceLineTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.InvoiceLineTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Line Type:"}
        Me.InvoiceLineTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' A text box used as a selector. It has a Name and IsFilter like the other filters, but it
        ' is not IsRequired.
        Me.ClientInvoiceIDFilterSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientInvoiceIDFilterSelector", .IsFilter = True, .Height = 23}
        ' The box and its label are the only filter controls given ReadOnly rather than Full
        ' design permission.
        Me.ClientInvoiceIDFilterSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        Me.ClientInvoiceIDFilterSelector_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Invoice:"}
        Me.ClientInvoiceIDFilterSelector_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        ' The ">>" button gets only a caption, with no name, height or permission set here.
        Me.ClientInvoiceIDFilterSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>"}

        Me.HazardousBatteryConsignmentClientIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "HazardousBatteryConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.HazardousBatteryConsignmentClientIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazardous Battery Client:"}
        Me.HazardousBatteryConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.AssetTypeIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.AssetTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.AssetModelIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.AssetModelIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
        Me.AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.SmartMeterGroupIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SmartMeterGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.SmartMeterGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.SmartMeterGroupIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Smart Meter Group:"}
        Me.SmartMeterGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.HazardGroupIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "HazardGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.HazardGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.HazardGroupIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazard Group:"}
        Me.HazardGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.ClientPriceIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ClientPriceIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ClientPriceIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.ClientPriceIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Price Def:"}
        Me.ClientPriceIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' Both check-box filters are plain IsFilter controls. Their matching grid columns,
        ' HasClientPrice and HasNoClientPrice, are Excluded CheckBoxColumn entries.
        Me.HasClientPriceFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "HasClientPriceFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.HasClientPriceFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.HasClientPriceFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Has Client Price?:"}
        Me.HasClientPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.HasNoClientPriceFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "HasNoClientPriceFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.HasNoClientPriceFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
        Me.HasNoClientPriceFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "No Client Price?:"}
        Me.HasNoClientPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' Grid
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other COLUMN_ entries only by the 21 in the fourth argument and by
        ' being pinned Left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The names come from Common.DAL.Silos.ClientInvoiceLine_Summary.Fields, so renaming a
        ' constant there renames the column here. The ID columns use DecimalColumn and
        ' PermissionType.Excluded.
        Grid_Columns.AssetModelID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.AssetModelID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.AssetTypeID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientInvoiceID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientInvoiceID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientPriceID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The three flag columns are CheckBoxColumn. HasClientPriceOrFutureProcessedDate is also
        ' passed to the Client Prices menu item, so it must be assigned before that item is
        ' created.
        Grid_Columns.HasClientPrice = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HasClientPrice, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasClientPriceOrFutureProcessedDate = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HasClientPriceOrFutureProcessedDate, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasNoClientPrice = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HasNoClientPrice, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardGroupID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HazardGroupID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardousBatteryConsignmentClientID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HazardousBatteryConsignmentClientID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.InvoiceLineTypeID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SmartMeterGroupID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.SmartMeterGroupID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.TrafficLightID, ColumnType.DecimalColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Excluded, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' GridColumn takes twenty-five positional arguments, so shifting one silently changes its
        ' meaning. Caption is third, pinning fifth, permission sixth and security group
        ' fourteenth. Text columns set the eleventh argument (here 50), while the date, money and
        ' quantity columns set the fourth instead.
        Grid_Columns.ClientName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientName, ColumnType.TextBoxColumn, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.InvoiceLineTypeName, ColumnType.TextBoxColumn, "Invoice Line Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The column binds the InvoiceRef field but is captioned "Statement Ref".
        Grid_Columns.InvoiceRef = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.InvoiceRef, ColumnType.TextBoxColumn, "Statement Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceRef = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientPriceRef, ColumnType.TextBoxColumn, "Client Price Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 60, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only date column, yet it is a centred TextBoxColumn. Both format slots hold "dd MMM
        ' yyyy", which in .NET custom date format is a two-digit day, an abbreviated month name
        ' and a four-digit year.
        Grid_Columns.ProcessedDate = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ProcessedDate, ColumnType.TextBoxColumn, "Processed Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.HazardousBatteryConsignmentClientName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HazardousBatteryConsignmentClientName, ColumnType.TextBoxColumn, "Hazardous Battery Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A 5-wide SeparatorColumn between the client/reference group and the asset group.
        Grid_Columns.PreSeparator132105 = New GridColumn("PreSeparator132105", ColumnType.SeparatorColumn, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.AssetTypeName, ColumnType.TextBoxColumn, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.AssetModelName, ColumnType.TextBoxColumn, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SmartMeterGroupName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.SmartMeterGroupName, ColumnType.TextBoxColumn, "Smart Meter Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardGroupName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.HazardGroupName, ColumnType.TextBoxColumn, "Hazard Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator132099 = New GridColumn("PostSeparator132099", ColumnType.SeparatorColumn, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' "c2" is the .NET currency format with two decimals, so 12.5 shows as 12.50 with the
        ' current culture's currency symbol.
        Grid_Columns.ClientPrice = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientPrice, ColumnType.DecimalColumn, "Item Price", 90, PinnedColumnPosition.None,
                                                       PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                                                       Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' "p2" multiplies by 100 and adds a percent sign, so a stored 0.15 shows as 15.00 %, while
        ' a stored 15 would show as 1,500.00 %.
        Grid_Columns.MarkupPercent = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.MarkupPercent, ColumnType.DecimalColumn, "Markup (%)", 90, PinnedColumnPosition.None,
                                                       PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                                                       Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        ' One of two columns with a Sum summary. The custom pattern groups thousands and keeps up
        ' to three optional decimals, so 1234567.5 shows as 1,234,567.5. The other slot's "g3"
        ' keeps three significant digits, so the same value reads 1.23E+06.
        Grid_Columns.ItemQty = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ItemQty, ColumnType.DecimalColumn, "Item Qty", 90, PinnedColumnPosition.None,
                                                       PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                                                       ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Summed with "c2", so rows of 10 and 2.5 total 12.50 in the current currency. ClientPrice
        ' and MarkupPercent pass Nothing in the summary slots and get no total.
        Grid_Columns.TotalPriceExcVAT = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.TotalPriceExcVAT, ColumnType.DecimalColumn, "Total Price", 90, PinnedColumnPosition.None,
                                                       PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                                                       ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The first of three columns pinned Right; the status and dropdown columns follow it.
        Grid_Columns.PreSeparator136169 = New GridColumn("PreSeparator136169", ColumnType.SeparatorColumn, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only text column pinned Right, so the status stays visible next to the row menu.
        Grid_Columns.ClientInvoiceLineStatusName = New GridColumn(Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientInvoiceLineStatusName, ColumnType.TextBoxColumn, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The fourth argument repeats the name of the dropdown column built below. This item uses
        ' "Client Invoices", True in the sixth argument, and Nothing in the last.
        Dim viewAllocationsButtonMenuItem = New DropDownButtonMenuItem("GRID_VIEWCLIENTINVOICELINEBUTTON", "Activity Breakdown >>", Nothing, "GridDropdownButton", "Client Invoices", True, False, DropDownButtonMenuItemType.Link, Nothing, Nothing)
        ' This item differs from the first in its security group, in passing False as the sixth
        ' argument, and in passing the HasClientPriceOrFutureProcessedDate column as its last
        ' argument.
        Dim viewCasesButtonMenuItem = New DropDownButtonMenuItem("GRID_VIEWCLIENTPRICEBUTTON", "Client Prices >>", Nothing, "GridDropdownButton", "Client Prices", False, False, DropDownButtonMenuItemType.Link, Nothing, Grid_Columns.HasClientPriceOrFutureProcessedDate)

        ' Holds both menu items in the twenty-second argument. It uses PermissionType.Full, the
        ' "Universal Full Access" group, a 100 in the fourth argument, and right pinning.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButtonColumn, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {viewAllocationsButtonMenuItem, viewCasesButtonMenuItem}, Nothing, Nothing, Nothing)

        ' Receives the column structure's type, not instances, together with the ClientID field
        ' constant, PermissionType.Full and the "Client Invoices" group.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.ClientInvoiceLine_Summary.Fields.ClientID, PermissionType.Full, False, False, True, False, False, False, "Client Invoices", False, Nothing, Nothing, Nothing, False, False)

        ' A single-tab strip. The "Grid" argument equals GridTab.Name.
        Me.Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({Me.GridTab}), "Grid")
        ' Must follow the TabStrip's creation. This is the only place the stored configuration is
        ' used.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub
End Class

End Namespace
