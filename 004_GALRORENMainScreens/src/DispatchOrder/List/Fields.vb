' Builds, in one constructor pass, every control a dispatch order list screen is made of: header
' labels showing a title and the current user, a collapsible filter panel with its buttons and a
' validation label, paired filter inputs and caption labels, an add button, an export button, a
' single tab, a grid and the tab strip around it. Grid columns are not instance members. They are
' written into shared properties of a nested structure whose type is then handed to the grid, so
' the columns are assigned before the grid is created. Each construction overwrites those shared
' column objects, and the stored configuration is used only by the final tab strip call.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Screens.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DictionaryEntry_WEBSTORE
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace DispatchOrder.List


''' <summary>
''' Every control is exposed as a settable public property, so code outside this class can read or
''' replace any of them. Nothing in this class wires events, lays controls out or reads control
''' values; the constructor only creates objects, sets their captions, sizes and permissions, and
''' records the grid columns.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument only so it can be passed to the tab strip's key handler
    ''' setup as the last construction step; no other member in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' Fields
    Public Property HeaderPanelTitleLabel As Label
    ''' <summary>
    ''' Unlike the title label, this one is created with no caption text, only a font and a yellow
    ''' colour, so it carries whatever caption other code later assigns.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' The caption is composed once, at construction, from the current user, so a later change to
    ''' that user does not show here unless the caption is reassigned.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' Clear and Filter are created with captions and heights only; nothing in this class handles
    ''' their clicks or links them to the filter inputs.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    ''' <summary>
    ''' The expanded and collapsed filter labels have the same caption, font and colour; the
    ''' collapsed one differs only in its vertical text orientation.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    ''' <summary>
    ''' Collapse and expand are two separate buttons rather than one toggle, each with its own arrow
    ''' caption, so code that shows one is expected to deal with the other as well.
    ''' </summary>
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' Starts with empty caption text, and its font is requested with different arguments from the
    ''' white heading labels, so it stands apart from them.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Defaults to 4105 for each new instance; nothing in this class reads it, and because it is a
    ''' Nullable(Of Integer) a caller can also set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4105
    ''' <summary>
    ''' Assigned last in the constructor, after the grid, so it is still Nothing while every other
    ''' control is being created.
    ''' </summary>
    Public Property Tabs As TabStrip
    ''' <summary>
    ''' The only tab on the screen; its Name "Grid" is the same string passed to the tab strip
    ''' constructor together with it, so renaming one without the other breaks that match.
    ''' </summary>
    Public Property GridTab As Tab
    ''' <summary>
    ''' Secured under the "Dispatch Order Detail" group, the same group given to the grid's
    ''' "&gt;&gt;" edit column, while the export button shares the "Dispatch Order List" group with
    ''' the tab.
    ''' </summary>
    Public Property AddDispatchOrderButton As Button
    Public Property ExportReportButton As Button
    ''' <summary>
    ''' Unlike the other combo boxes, its name carries an extra "Filter" prefix, and it pairs with
    ''' the hidden grid column FilterDispatchOrderStatusID that uses the same stem.
    ''' </summary>
    Public Property FilterDispatchOrderStatusIDFilterComboBox As ComboBox
    Public Property FilterDispatchOrderStatusIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Generic over Integer; the constructor limits it to plus or minus two billion and gives it
    ''' the only placeholder text among the filters.
    ''' </summary>
    Public Property DispatchOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property DispatchOrderNoFilterTextBox_Label As Label
    Public Property DispatchOrderPriorityIDFilterComboBox As ComboBox
    Public Property DispatchOrderPriorityIDFilterComboBox_Label As Label
    Public Property DispatchOrderTypeIDFilterComboBox As ComboBox
    Public Property DispatchOrderTypeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Specified and not-specified serial number are two independent checkboxes. Nothing in this
    ''' class makes them exclusive, so both can be ticked, or neither.
    ''' </summary>
    Public Property IsSpecifiedSerialNoFilterCheckBox As CheckBox
    Public Property IsSpecifiedSerialNoFilterCheckBox_Label As Label
    Public Property IsNotSpecifiedSerialNoFilterCheckBox As CheckBox
    Public Property IsNotSpecifiedSerialNoFilterCheckBox_Label As Label
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label
    Public Property OwnerClientIDFilterComboBox As ComboBox
    Public Property OwnerClientIDFilterComboBox_Label As Label
    Public Property DispatchToClientIDFilterComboBox As ComboBox
    Public Property DispatchToClientIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The only free-text filter; every other filter is a combo box, a numeric box, a checkbox or a
    ''' date picker.
    ''' </summary>
    Public Property ClientPORefFilterTextBox As NonMaskedTextBox
    Public Property ClientPORefFilterTextBox_Label As Label
    Public Property IsRepatriationFilterCheckBox As CheckBox
    Public Property IsRepatriationFilterCheckBox_Label As Label
    Public Property HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox As CheckBox
    Public Property HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label As Label
    ''' <summary>
    ''' From and To pickers get identical format and bounds, and nothing in this class checks that
    ''' the From value comes before the To value.
    ''' </summary>
    Public Property OrderDateFromFilterDatePicker As DatePicker
    Public Property OrderDateFromFilterDatePicker_Label As Label
    Public Property OrderDateToFilterDatePicker As DatePicker
    Public Property OrderDateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' Created only after every Grid_Columns shared property has been filled in, and before the tab
    ''' strip.
    ''' </summary>
    Public Property Grid As Grid

    ' Methods
    Public Sub New(configuration As Configuration)

        ' Store the configuration
        _cfg = configuration

        ' Instantiate header panel controls
        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Dispatch Orders"
        }
        ' Gets a font built with 12 where the title uses 14; both take the same two trailing
        ' flags.
        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }
        ' The caption joins display name and role with " - ", so a display name "Name" and role
        ' "Role" give "Name - Role". AutoSize is off, so the label keeps the size it is given
        ' instead of fitting its text, and TopRight places the text in its upper right corner.
        Me.HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' Instantiate filter panel expanded controls
        Me.FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }
        ' Same caption as the expanded label but drawn vertically, so the word fits a narrow, tall
        ' area.
        Me.FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' Instantiate filter panel controls
        Me.FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
            .Height = 29
        }
        ' Every button created in this constructor is 29 high, while every filter input is 23
        ' high; a new control should follow the same sizes to line up.
        Me.FilterPanelExpandButton = New Button With {
            .Caption = ">>",
            .Height = 29
        }
        ' In WinForms-style captions the ampersand marks the letter after it as the keyboard
        ' access key: F here, L for Clear, A for Add and X for Export, so none of the four clash.
        Me.FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
            .Height = 29
        }
        Me.FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
            .Height = 29
        }
        ' FromArgb with red 255, green 247 and blue 91 gives a pale yellow, near the named
        ' Color.Yellow used for the subtitle, which is red 255, green 255, blue 0, but not the
        ' same colour.
        Me.Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }
        ' Among the panel controls, only the two heading labels and the validation label get a
        ' design permission type; the four panel buttons and the header labels keep whatever their
        ' permissions object holds by default.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Standard

        ' Instantiate tabs
        Me.GridTab = New Tab() With {
            .Name = "Grid", .Caption = "Dispatch Orders"
        }
        ' The "Dispatch Order List" string set here is repeated on the export button, on every
        ' visible data column and on the grid itself, so all of these share one security group.
        Me.GridTab.ControlPermissions.SecurityGroup = "Dispatch Order List"


        ' Instantiate tab controls
        Me.AddDispatchOrderButton = New Button With {
            .Caption = "&Add Dispatch Order",
            .Name = "AddDispatchOrder", .Height = 29,
            .IsDataAction = True
        }
        ' The group differs from the tab's, so the add button and the list are secured under
        ' separate names.
        Me.AddDispatchOrderButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
        ' IsDataAction is False here but True for the add button; apart from captions, names and
        ' security groups, that is the only setting in which the two buttons differ.
        Me.ExportReportButton = New Button With {
            .Caption = "E&xport to Excel",
            .Name = "ExportReport", .Height = 29,
            .IsDataAction = False
        }
        Me.ExportReportButton.ControlPermissions.SecurityGroup = "Dispatch Order List"

        ' Instantiate filter panel controls
        Me.FilterDispatchOrderStatusIDFilterComboBox = New ComboBox With {
            .Name = "FilterDispatchOrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        ' Every filter input and its label follow the same four steps: create the input with
        ' IsFilter and height 23, set it to Standard, create a white label marked IsFilterLabel,
        ' and set the label to Standard. A new filter pair should repeat that pattern.
        Me.FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.FilterDispatchOrderStatusIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"
        }
        Me.FilterDispatchOrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' In standard .NET formatting "d0" shows an integer with no group separators, so 1234
        ' displays as "1234". The bounds are Decimal literals (D suffix), and two billion either
        ' way stays inside the Int32 limit of 2,147,483,647, so any value the box accepts fits its
        ' Integer type argument.
        Me.DispatchOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "DispatchOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000D, .MaxValue = 2000000000D, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23
        }
        Me.DispatchOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.DispatchOrderNoFilterTextBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Order No:"
        }
        Me.DispatchOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' The label caption "Pick Priority:" matches the grid header of the PriorityName column,
        ' linking this filter to that visible column.
        Me.DispatchOrderPriorityIDFilterComboBox = New ComboBox With {
            .Name = "DispatchOrderPriorityIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        Me.DispatchOrderPriorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.DispatchOrderPriorityIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pick Priority:"
        }
        Me.DispatchOrderPriorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' The label "Order Type:" matches the DispatchOrderTypeName column header, and the combo
        ' pairs with the hidden DispatchOrderTypeID column.
        Me.DispatchOrderTypeIDFilterComboBox = New ComboBox With {
            .Name = "DispatchOrderTypeIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        Me.DispatchOrderTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.DispatchOrderTypeIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Order Type:"
        }
        Me.DispatchOrderTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' Both serial number checkboxes have grid counterparts, but only the specified one is
        ' visible there; IsNotSpecifiedSerialNo is a hidden column.
        Me.IsSpecifiedSerialNoFilterCheckBox = New CheckBox With {
            .Name = "IsSpecifiedSerialNoFilterCheckBox", .IsFilter = True, .Height = 23
        }
        Me.IsSpecifiedSerialNoFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.IsSpecifiedSerialNoFilterCheckBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Specified Serial No?:"
        }
        Me.IsSpecifiedSerialNoFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.IsNotSpecifiedSerialNoFilterCheckBox = New CheckBox With {
            .Name = "IsNotSpecifiedSerialNoFilterCheckBox", .IsFilter = True, .Height = 23
        }
        Me.IsNotSpecifiedSerialNoFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.IsNotSpecifiedSerialNoFilterCheckBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Not Specified Serial No?:"
        }
        Me.IsNotSpecifiedSerialNoFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' Three client combo boxes follow: consignment, owner and dispatch-to. Each has a hidden
        ' numeric ID column and a visible name column in the grid.
        Me.ConsignmentClientIDFilterComboBox = New ComboBox With {
            .Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.ConsignmentClientIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"
        }
        Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.OwnerClientIDFilterComboBox = New ComboBox With {
            .Name = "OwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        Me.OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.OwnerClientIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner:"
        }
        Me.OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.DispatchToClientIDFilterComboBox = New ComboBox With {
            .Name = "DispatchToClientIDFilterComboBox", .IsFilter = True, .Height = 23
        }
        Me.DispatchToClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.DispatchToClientIDFilterComboBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch To Client:"
        }
        Me.DispatchToClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' The caption "Client PO Ref:" matches the two-line ClientPORef column header, which uses
        ' vbCrLf to break after "Client".
        Me.ClientPORefFilterTextBox = New NonMaskedTextBox With {
            .Name = "ClientPORefFilterTextBox", .IsFilter = True, .Height = 23
        }
        Me.ClientPORefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.ClientPORefFilterTextBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client PO Ref:"
        }
        Me.ClientPORefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' Pairs with the visible IsRepatriation checkbox column, whose header is "Repatriation?".
        Me.IsRepatriationFilterCheckBox = New CheckBox With {
            .Name = "IsRepatriationFilterCheckBox", .IsFilter = True, .Height = 23
        }
        Me.IsRepatriationFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.IsRepatriationFilterCheckBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repatriation?:"
        }
        Me.IsRepatriationFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' The label reads "Transport Costs Only?:", while the matching grid column header reads
        ' "Transport Costs?" over two lines.
        Me.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox = New CheckBox With {
            .Name = "HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox", .IsFilter = True, .Height = 23
        }
        Me.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Transport Costs Only?:"
        }
        Me.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' "dd/MM/yyyy" puts the day first. The bound strings are parsed by CDate under the current
        ' culture, and since each has equal day and month parts, the result is the same whichever
        ' order that culture uses.
        Me.OrderDateFromFilterDatePicker = New DatePicker With {
            .Name = "OrderDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23
        }
        Me.OrderDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.OrderDateFromFilterDatePicker_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Order Date From:"
        }
        Me.OrderDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard
        ' Same format and bounds as the From picker, so both ends of a range accept exactly the
        ' same span.
        Me.OrderDateToFilterDatePicker = New DatePicker With {
            .Name = "OrderDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23
        }
        Me.OrderDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Standard
        Me.OrderDateToFilterDatePicker_Label = New Label With {
            .IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Order Date To:"
        }
        Me.OrderDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Standard

        ' Instantiate grid columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other five standard columns, this one is pinned Left and passes 21 as its
        ' fourth argument where they pass Nothing.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The hidden numeric ID columns line up one for one with the six filter combo boxes:
        ' consignment, priority, type, dispatch-to, status and owner. The readable names appear in
        ' separate visible text columns further down.
        Grid_Columns.ConsignmentClientID = New GridColumn(DispatchOrder_List.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' DispatchOrderID is also the field constant passed to the grid constructor as its third
        ' argument.
        Grid_Columns.DispatchOrderID = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The numeric order number stays hidden; the visible order number is DispatchOrderNoText,
        ' a text column.
        Grid_Columns.DispatchOrderNo = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderPriorityID = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERPRIORITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderTypeID = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchToClientID = New GridColumn(DispatchOrder_List.Fields.DISPATCHTOCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterDispatchOrderStatusID = New GridColumn(DispatchOrder_List.Fields.FILTERDISPATCHORDERSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden, while its counterpart IsSpecifiedSerialNo is shown as a visible checkbox column.
        Grid_Columns.IsNotSpecifiedSerialNo = New GridColumn(DispatchOrder_List.Fields.ISNOTSPECIFIEDSERIALNO, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OwnerClientID = New GridColumn(DispatchOrder_List.Fields.OWNERCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden like the ID columns above it, but no filter control in this class corresponds to
        ' it.
        Grid_Columns.TrafficLightID = New GridColumn(DispatchOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first visible column. Across all columns here, a number in the fourth argument (140,
        ' 90, 60, 82, 29, 21, 5) and a number after the four Boolean flags (10, 25, 50) never
        ' appear together. This one takes 10 in the latter, while names take 25 and clients and PO
        ' ref take 50.
        Grid_Columns.DispatchOrderNoText = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERNOTEXT, ColumnType.Text, "Dispatch" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 10, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as a Text column yet given "dd MMM yyyy HH:mm" twice and centred. In .NET date
        ' formatting that pattern means a two-digit day, an abbreviated month name, a four-digit
        ' year and a 24-hour time.
        Grid_Columns.OrderDateTime = New GridColumn(DispatchOrder_List.Fields.ORDERDATETIME, ColumnType.Text, "Order Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.PriorityName = New GridColumn(DispatchOrder_List.Fields.PRIORITYNAME, ColumnType.Text, "Pick Priority", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like the other three visible checkbox columns, it passes 60 in the fourth argument and
        ' is centred.
        Grid_Columns.IsRepatriation = New GridColumn(DispatchOrder_List.Fields.ISREPATRIATION, ColumnType.CheckBox, "Repatriation?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines, as it does for most of the longer captions that
        ' follow.
        Grid_Columns.ConsignmentClientName = New GridColumn(DispatchOrder_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OwnerClientName = New GridColumn(DispatchOrder_List.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchToClientName = New GridColumn(DispatchOrder_List.Fields.DISPATCHTOCLIENTNAME, ColumnType.Text, "Dispatch" & vbCrLf & "To Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden and without a header, unlike the dispatch-to name column before it, and no filter
        ' control corresponds to it.
        Grid_Columns.DispatchToFullAddress = New GridColumn(DispatchOrder_List.Fields.DISPATCHTOFULLADDRESS, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderTypeName = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERTYPENAME, ColumnType.Text, "Order Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsSpecifiedSerialNo = New GridColumn(DispatchOrder_List.Fields.ISSPECIFIEDSERIALNO, ColumnType.CheckBox, "Specified" & vbCrLf & "Serial No?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPORef = New GridColumn(DispatchOrder_List.Fields.CLIENTPOREF, ColumnType.Text, "Client" & vbCrLf & "PO Ref", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasNonZeroTransportCostDispatchLoadOrder = New GridColumn(DispatchOrder_List.Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER, ColumnType.CheckBox, "Transport" & vbCrLf & "Costs?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AvailableToProcessDateTime = New GridColumn(DispatchOrder_List.Fields.AVAILABLETOPROCESSDATETIME, ColumnType.Text, "Available To Pick" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Uses the date-only pattern "dd MMM yyyy" and 90 in the fourth argument, where the
        ' date/time columns use 140.
        Grid_Columns.PickingCompleteDate = New GridColumn(DispatchOrder_List.Fields.PICKINGCOMPLETEDATE, ColumnType.Text, "Picking Complete" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.LastDispatchedDateTime = New GridColumn(DispatchOrder_List.Fields.LASTDISPATCHEDDATETIME, ColumnType.Text, "Last Dispatched" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' This column and the next three are numeric, right-aligned and summed, with "n0" for both
        ' the summary and the cell format. In standard .NET formatting, under a culture with comma
        ' grouping, a total of 1234.6 shows as "1,235".
        Grid_Columns.MaxAssetCount = New GridColumn(DispatchOrder_List.Fields.MAXASSETCOUNT, ColumnType.Numeric, "Max No" & vbCrLf & "of Assets", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.TotalAssetCount = New GridColumn(DispatchOrder_List.Fields.TOTALASSETCOUNT, ColumnType.Numeric, "No of Assets" & vbCrLf & "Assigned", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.DispatchedAssetCount = New GridColumn(DispatchOrder_List.Fields.DISPATCHEDASSETCOUNT, ColumnType.Numeric, "No of Assets" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.StockLocation_DispatchPalletCount = New GridColumn(DispatchOrder_List.Fields.STOCKLOCATION_DISPATCHPALLETCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Pallets", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' A separator, not data, pinned Right. It is assigned just before the status column and
        ' the two button columns, which are also pinned Right.
        Grid_Columns.PreSeparator103821 = New GridColumn("PreSeparator103821", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only data column pinned Right; the other data columns are unpinned.
        Grid_Columns.DispatchOrderStatusName = New GridColumn(DispatchOrder_List.Fields.DISPATCHORDERSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Button column with Standard permission rather than View, secured under "Dispatch Order
        ' Picking", a group that appears nowhere else in this class.
        Grid_Columns.EditDispatchOrder_ProcessingButton = New GridColumn("GRID_EDITDISPATCHORDER_PROCESSINGBUTTON", ColumnType.Button, "Picking >>", 82, PinnedColumnPosition.Right, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column here that passes True as the first of the four Boolean flags; its group
        ' matches the add button's "Dispatch Order Detail".
        Grid_Columns.EditDispatchOrderButton = New GridColumn("GRID_EDITDISPATCHORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Standard, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Detail", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Instantiate grid
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), DispatchOrder_List.Fields.DISPATCHORDERID, PermissionType.Standard,
              False, False, True, False, False, False, "Dispatch Order List".ToString, False, Nothing, Nothing, Nothing, False, False)

        ' Instantiate the tabstrip
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
        ' This call is the only use of the stored configuration, and it comes after the tab strip
        ' is created because it is a method on that tab strip.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)

    End Sub



    ''' <summary>
    ''' Holds nothing but Shared properties and is never instantiated here; the constructor passes
    ''' its type to the grid. Because the properties are Shared, every Fields instance works with
    ''' one set of column objects, and each construction replaces them. Until one Fields has been
    ''' built, every property here is Nothing.
    ''' </summary>
    Friend Structure Grid_Columns
        ' Standard grid columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' The data columns are declared in the same order the constructor assigns them; adding a
        ''' column takes both a property here and a matching assignment there.
        ''' </summary>
        Public Shared Property ConsignmentClientID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property DispatchOrderNo As GridColumn
        Public Shared Property DispatchOrderPriorityID As GridColumn
        Public Shared Property DispatchOrderTypeID As GridColumn
        Public Shared Property DispatchToClientID As GridColumn
        Public Shared Property FilterDispatchOrderStatusID As GridColumn
        Public Shared Property IsNotSpecifiedSerialNo As GridColumn
        Public Shared Property OwnerClientID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property DispatchOrderNoText As GridColumn
        Public Shared Property OrderDateTime As GridColumn
        Public Shared Property PriorityName As GridColumn
        Public Shared Property IsRepatriation As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property OwnerClientName As GridColumn
        Public Shared Property DispatchToClientName As GridColumn
        Public Shared Property DispatchToFullAddress As GridColumn
        Public Shared Property DispatchOrderTypeName As GridColumn
        Public Shared Property IsSpecifiedSerialNo As GridColumn
        Public Shared Property ClientPORef As GridColumn
        Public Shared Property HasNonZeroTransportCostDispatchLoadOrder As GridColumn
        Public Shared Property AvailableToProcessDateTime As GridColumn
        Public Shared Property PickingCompleteDate As GridColumn
        Public Shared Property LastDispatchedDateTime As GridColumn
        Public Shared Property MaxAssetCount As GridColumn
        Public Shared Property TotalAssetCount As GridColumn
        Public Shared Property DispatchedAssetCount As GridColumn
        Public Shared Property StockLocation_DispatchPalletCount As GridColumn
        ''' <summary>
        ''' The odd numeric suffix is part of the literal column name passed to its constructor, so
        ''' that string and this property name match.
        ''' </summary>
        Public Shared Property PreSeparator103821 As GridColumn
        Public Shared Property DispatchOrderStatusName As GridColumn

        ''' <summary>
        ''' The two button columns get literal names with a GRID_ prefix rather than the field
        ''' constants the data columns use.
        ''' </summary>
        Public Shared Property EditDispatchOrder_ProcessingButton As GridColumn
        Public Shared Property EditDispatchOrderButton As GridColumn
    End Structure


End Class


End Namespace
