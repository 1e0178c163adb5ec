' Builds, in one constructor call, every screen element for a filtered list of client statements
' and invoices. These are header labels, a filter panel with collapse and expand buttons, text,
' combo and date filter inputs, action buttons, and a grid inside a single-tab strip. Each control
' and grid column is created and given its caption, size and permission settings in the
' constructor, so all properties are populated from the moment the object exists. Grid columns
' live as shared properties of a nested structure and are all assigned before the Grid is built
' from that structure's type. The tab strip is created last so its key handlers can be attached
' with the stored configuration.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Bars
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Images
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Helpers

Imports RalnoRo.WinForms.Settings

Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos


Namespace ClientInvoice.List

   ''' <summary>
   ''' Exposes the controls as public auto-properties that the constructor sets once; nothing in
   ''' this class wires events, loads data or positions controls, so those concerns sit with
   ''' whatever consumes these properties.
   ''' </summary>
   Public Class Fields

      Implements IFields

      ''' <summary>
      ''' Configuration handed in at construction; within this class it is read once, to attach
      ''' custom key handlers to the tab strip at the end of the constructor.
      ''' </summary>
      Private ReadOnly _cfg As Configuration


      ''' <summary>
      ''' The three header labels differ in font size, colour and alignment; the subtitle is created
      ''' without a caption, so it shows no text until one is assigned to it.
      ''' </summary>
      Property HeaderPanelTitleLabel As Label
      Property HeaderPanelSubTitleLabel As Label
      Property HeaderPanelUserInfoLabel As Label
      ' Filter Panel
      ' Filter Panel Buttons
      Property FilterPanelClearButton As Button
      ''' <summary>
      ''' Filter and Clear are created with the same height of 29 used by the collapse, expand and
      ''' action buttons.
      ''' </summary>
      Property FilterPanelFilterButton As Button
      Property FilterPanelExpandedFilterLabel As Label
      Property FilterPanelCollapsedFilterLabel As Label
      ''' <summary>
      ''' The "&lt;&lt;" and "&gt;&gt;" buttons pair with the two "Filters" labels, which are
      ''' identical except that the collapsed one has vertical text orientation.
      ''' </summary>
      Property FilterPanelCollapseButton As Button
      Property FilterPanelExpandButton As Button
      ' Add Validation Message
      Property Filter_ValidationLabel As Label
      ''' <summary>
      ''' Nullable screen identifier that starts with a fixed value; the constructor does not touch
      ''' it, and being public with a setter it can be replaced or cleared by callers.
      ''' </summary>
      Public Property AppScreenID As Integer? = 5938

      Property Tabs As TabStrip
      Property GridTab As Tab
      Property AddClientInvoice_SalesOrderButton As Button
      Property AddClientInvoice_ClientInvoiceGroupButton As Button
      Property AddClientInvoice_ManualButton As Button
      Property ClientInvoice_RefreshButton As Button
      Property ExportToExcelButton As Button
      ''' <summary>
      ''' The reference text box is the only filter given placeholder text, "Super Filter".
      ''' </summary>
      Property InvoiceRefFilterTextBox As NonMaskedTextBox
      Property InvoiceRefFilterTextBox_Label As Label
      Property ClientIDFilterComboBox As ComboBox
      Property ClientIDFilterComboBox_Label As Label
      Property InvoiceTypeIDFilterComboBox As ComboBox
      Property InvoiceTypeIDFilterComboBox_Label As Label
      Property ClientInvoiceGroupTypeIDFilterComboBox As ComboBox
      Property ClientInvoiceGroupTypeIDFilterComboBox_Label As Label
      ''' <summary>
      ''' The sales order filter is a plain text box with a "&gt;&gt;" button and a label, not a
      ''' combo box; the nullable SalesOrderID beside it is left as Nothing by the constructor and
      ''' is a distinct member from the Grid_Columns property of the same name.
      ''' </summary>
      Property SalesOrderIDFilterSelector As NonMaskedTextBox
      Public Property SalesOrderID As Integer?
      Property SalesOrderIDFilterSelector_Button As Button
      Property SalesOrderIDFilterSelector_Label As Label
      Property ClientInvoiceGroupIDFilterComboBox As ComboBox
      Property ClientInvoiceGroupIDFilterComboBox_Label As Label
      Property FilterInvoiceStatusIDFilterComboBox As ComboBox
      Property FilterInvoiceStatusIDFilterComboBox_Label As Label
      ''' <summary>
      ''' Statement dates and invoice dates each get a From and a To picker, giving two independent
      ''' date ranges.
      ''' </summary>
      Property StatementDateFromFilterDatePicker As DatePicker
      Property StatementDateFromFilterDatePicker_Label As Label
      Property StatementDateToFilterDatePicker As DatePicker
      Property StatementDateToFilterDatePicker_Label As Label
      Property InvoiceDateFromFilterDatePicker As DatePicker
      Property InvoiceDateFromFilterDatePicker_Label As Label
      Property InvoiceDateToFilterDatePicker As DatePicker
      Property InvoiceDateToFilterDatePicker_Label As Label

      ''' <summary>
      ''' Its columns are not properties of this class but shared members of Grid_Columns below.
      ''' </summary>
      Property Grid As Grid
      ''' <summary>
      ''' Column definitions are Shared, so there is one set per type rather than per Fields object:
      ''' constructing a second Fields replaces every column object, and anything reading them
      ''' through the type afterwards sees the newest set. Friend limits access to this assembly.
      ''' </summary>
      Friend Structure Grid_Columns


         ''' <summary>
         ''' The six upper-case flag and error columns are captionless text columns; only
         ''' COLUMN_ERRORBUTTON is given a width (21) and pinned, to the left.
         ''' </summary>
         Public Shared Property COLUMN_ISVALID As GridColumn
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn
         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn

         ''' <summary>
         ''' The ID columns are numeric and captionless, and take their names from the Silos
         ''' ClientInvoice_List.Fields constants instead of literals.
         ''' </summary>
         Public Shared Property ClientID As GridColumn


         Public Shared Property ClientInvoiceGroupID As GridColumn


         Public Shared Property ClientInvoiceGroupTypeID As GridColumn


         Public Shared Property ClientInvoiceID As GridColumn


         Public Shared Property FilterInvoiceStatusID As GridColumn


         Public Shared Property InvoiceTypeID As GridColumn


         Public Shared Property SalesOrderID As GridColumn


         Public Shared Property TrafficLightID As GridColumn

         ''' <summary>
         ''' From here the columns carry captions and the "Client Invoices" group string, the same
         ''' text set as SecurityGroup on the tab and action buttons.
         ''' </summary>
         Public Shared Property InvoiceRef As GridColumn


         Public Shared Property StatementVersionNo As GridColumn


         Public Shared Property StatementDate As GridColumn


         Public Shared Property InvoiceDate As GridColumn

         ''' <summary>
         ''' Separator columns are identified only by these exact literal names in the constructor;
         ''' each is a five-wide IsSeparator column that divides the visible columns into groups.
         ''' </summary>
         Public Shared Property PostSeparator133467 As GridColumn
         Public Shared Property ClientName As GridColumn


         Public Shared Property InvoiceTypeName As GridColumn


         Public Shared Property InvoiceFrequencyName As GridColumn


         Public Shared Property FromDate As GridColumn


         Public Shared Property ToDate As GridColumn


         Public Shared Property TotalPriceExcVAT As GridColumn

         Public Shared Property PreSeparator133481 As GridColumn
         Public Shared Property ClientInvoiceGroupTypeName As GridColumn


         Public Shared Property ClientInvoiceGroupName As GridColumn


         Public Shared Property SalesOrderNo As GridColumn

         ''' <summary>
         ''' This separator, InvoiceStatusName and EditClientInvoiceButton are the three columns
         ''' pinned to the right.
         ''' </summary>
         Public Shared Property PreSeparator133460 As GridColumn
         Public Shared Property InvoiceStatusName As GridColumn

         ''' <summary>
         ''' Named with the literal "GRID_EDITCLIENTINVOICEBUTTON" rather than a Silos constant.
         ''' </summary>
         Public Shared Property EditClientInvoiceButton As GridColumn

      End Structure

      ''' <summary>
      ''' Builds everything in a fixed sequence: header, filter panel chrome, tab and action
      ''' buttons, filter inputs with their labels, grid columns, then the grid and tab strip. The
      ''' last steps keep an order: the columns are set before the Grid is given the Grid_Columns
      ''' type, so anything it reads through that type is already assigned, and Tabs is assigned
      ''' before UseCustomKeyHandlers is called on it.
      ''' </summary>
      Public Sub New(configuration As Configuration)
         ' Stored as given, for the key-handler call at the end of the constructor.
         _cfg = configuration


         HeaderPanelTitleLabel = New Label With
            {
               .Font = StyleHelper.GetFont(14, False, False),
               .ForeColor = Color.White,
               .Caption = "Client Statements/Invoices"
            }

         HeaderPanelSubTitleLabel = New Label With
            {
               .Font = StyleHelper.GetFont(12, False, False),
               .ForeColor = Color.Yellow
            }

         ' The caption joins the current user's display name and role with " - " once, at
         ' construction, so later changes to the current user do not update it; AutoSize is off
         ' and the text is aligned top-right.
         HeaderPanelUserInfoLabel = New Label With
            {
               .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
               .AutoSize = False,
               .Font = StyleHelper.GetFont(8.25F, False, False),
               .ForeColor = Color.White,
               .TextAlignment = ContentAlignment.TopRight
            }

         FilterPanelExpandedFilterLabel = New Label With
            {
               .Caption = "Filters",
               .Font = StyleHelper.GetFont(14, False, False),
               .ForeColor = Color.White
            }

         FilterPanelCollapsedFilterLabel = New Label With
            {
               .Caption = "Filters",
               .Font = StyleHelper.GetFont(14, False, False),
               .ForeColor = Color.White,
               .TextOrientation = Orientation.Vertical
            }

         ' Ampersands in captions such as "&Filter" and "C&lear" follow the WinForms convention of
         ' marking the next letter as an Alt access key (F and L here); the add buttons below use
         ' N, A and D the same way, and Export uses P.
         FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
         FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
         FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
         FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

         ' Coloured with RGB 255, 247, 91, a pale yellow, unlike the plain white of the other
         ' panel labels.
         Filter_ValidationLabel = New Label With
            {
               .Caption = "",
               .Font = StyleHelper.GetFont(8, True, False),
               .ForeColor = Color.FromArgb(255, 247, 91)
            }

         ' The panel labels get design permission Read but no SecurityGroup, unlike the tab and
         ' action buttons.
         FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
         FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read

         Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Read


         ' The Name "Grid" is the same string passed to the TabStrip as its second argument at the
         ' end of the constructor.
         GridTab = New Tab With {.Name = "Grid", .Caption = "Client Statements/Invoices"}
         GridTab.ControlPermissions.SecurityGroup = "Client Invoices"


         ' These four buttons share IsDataAction True and the "Client Invoices" security group;
         ' Name values drop the "Button" suffix of the property names, and the refresh button's
         ' caption reads "Generate General Statement(s)" though its Name is ClientInvoice_Refresh.
         AddClientInvoice_SalesOrderButton = New Button With {.Caption = "Add Co&nsignment Order Statement(s)", .Name = "AddClientInvoice_SalesOrder", .Height = 29, .IsDataAction = True}
         AddClientInvoice_SalesOrderButton.ControlPermissions.SecurityGroup = "Client Invoices"

         AddClientInvoice_ClientInvoiceGroupButton = New Button With {.Caption = "&Add Invoice Group Statement(s)", .Name = "AddClientInvoice_ClientInvoiceGroup", .Height = 29, .IsDataAction = True}
         AddClientInvoice_ClientInvoiceGroupButton.ControlPermissions.SecurityGroup = "Client Invoices"

         AddClientInvoice_ManualButton = New Button With {.Caption = "A&dd Manual Statement", .Name = "AddClientInvoice_Manual", .Height = 29, .IsDataAction = True}
         AddClientInvoice_ManualButton.ControlPermissions.SecurityGroup = "Client Invoices"

         ClientInvoice_RefreshButton = New Button With {.Caption = "Generate General Statement(s)", .Name = "ClientInvoice_Refresh", .Height = 29, .IsDataAction = True}
         ClientInvoice_RefreshButton.ControlPermissions.SecurityGroup = "Client Invoices"

         ' Export is the only action button with IsDataAction False, while keeping the same
         ' security group.
         ExportToExcelButton = New Button With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
         ExportToExcelButton.ControlPermissions.SecurityGroup = "Client Invoices"


         ' Each filter input is followed by its label; inputs get IsFilter True and a height of
         ' 23, labels get IsFilterLabel True and white text, both get a DesignPermissionType, and
         ' each Name string repeats its property name exactly.
         InvoiceRefFilterTextBox = New NonMaskedTextBox With {.Name = "InvoiceRefFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}


         InvoiceRefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceRefFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Ref:"}


         InvoiceRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}


         ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         ClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}


         ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceTypeIDFilterComboBox = New ComboBox With {.Name = "InvoiceTypeIDFilterComboBox", .IsFilter = True, .Height = 23}


         InvoiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Type:"}


         InvoiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         ClientInvoiceGroupTypeIDFilterComboBox = New ComboBox With {.Name = "ClientInvoiceGroupTypeIDFilterComboBox", .IsFilter = True, .Height = 23}


         ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         ClientInvoiceGroupTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoicing Requirement:"}


         ClientInvoiceGroupTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         ' Unlike the other filter inputs and labels, this text box and its label get
         ' DesignPermissionType Write rather than Read.
         SalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}


         SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Write


         SalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}


         SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Write


         ' The selector button gets only a ">>" caption, with no Name, height or permission
         ' settings given here.
         SalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

         ClientInvoiceGroupIDFilterComboBox = New ComboBox With {.Name = "ClientInvoiceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}


         ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         ClientInvoiceGroupIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Invoice Group:"}


         ClientInvoiceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         FilterInvoiceStatusIDFilterComboBox = New ComboBox With {.Name = "FilterInvoiceStatusIDFilterComboBox", .IsFilter = True, .Height = 23}


         FilterInvoiceStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read


         FilterInvoiceStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice:"}


         FilterInvoiceStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         ' Pickers use the day-first "dd/MM/yyyy" format; CDate parses the bounds with the current
         ' culture's day and month order, but with both parts as 01 the result is 1 January in
         ' either order.
         StatementDateFromFilterDatePicker = New DatePicker With {.Name = "StatementDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}


         StatementDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read


         StatementDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Statement Date From:"}


         StatementDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         StatementDateToFilterDatePicker = New DatePicker With {.Name = "StatementDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}


         StatementDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read


         StatementDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Statement Date To:"}


         StatementDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceDateFromFilterDatePicker = New DatePicker With {.Name = "InvoiceDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}


         InvoiceDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Date From:"}


         InvoiceDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceDateToFilterDatePicker = New DatePicker With {.Name = "InvoiceDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}


         InvoiceDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read


         InvoiceDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Date To:"}


         InvoiceDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read



         ' GridColumn arguments are positional: the shown ones include a name, a ColumnType, a
         ' caption, a width, a Telerik pinned position and a PermissionType, with alignment and
         ' two format strings near the end; the many Nothing values leave those slots empty.
         Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.IsText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.IsText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.IsText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.IsText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Width 21 and left pinning are the only settings that set this column apart from the
         ' other five flag columns.
         Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.IsText, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.IsText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Because the name comes from a Silos constant, a rename of that constant carries through
         ' to this column.
         Grid_Columns.ClientID = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.ClientInvoiceGroupID = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTINVOICEGROUPID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.ClientInvoiceGroupTypeID = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTINVOICEGROUPTYPEID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.ClientInvoiceID = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTINVOICEID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.FilterInvoiceStatusID = New GridColumn(Silos.ClientInvoice_List.Fields.FILTERINVOICESTATUSID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.InvoiceTypeID = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICETYPEID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.SalesOrderID = New GridColumn(Silos.ClientInvoice_List.Fields.SALESORDERID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.TrafficLightID = New GridColumn(Silos.ClientInvoice_List.Fields.TRAFFICLIGHTID, ColumnType.IsNumeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.CreateEditDelete,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Text columns like this one pass a number (25 here, 50 for Client and Status, 15 for
         ' Type) in the slot after the four False flags, where the numeric and date columns pass
         ' Nothing.
         Grid_Columns.InvoiceRef = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICEREF, ColumnType.IsText, "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Chr(13) + Chr(10) is a carriage return and line feed, so the caption shows "Version"
         ' above "No". The custom pattern "################0" always shows at least one digit (0
         ' gives "0", 12 gives "12"), and "d0" is the standard integer format with no minimum
         ' padding.
         Grid_Columns.StatementVersionNo = New GridColumn(Silos.ClientInvoice_List.Fields.STATEMENTVERSIONNO, ColumnType.IsNumeric, "Version" + Chr(13) + Chr(10) + "No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

         ' Date columns are declared ColumnType.IsText but carry "dd MMM yyyy" in both format
         ' slots, giving a two-digit day, an abbreviated month name and a four-digit year, centred
         ' in a 90-wide column.
         Grid_Columns.StatementDate = New GridColumn(Silos.ClientInvoice_List.Fields.STATEMENTDATE, ColumnType.IsText, "Statement" + Chr(13) + Chr(10) + "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

         Grid_Columns.InvoiceDate = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICEDATE, ColumnType.IsText, "Invoice" + Chr(13) + Chr(10) + "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)



         ' Separators are captionless, five wide and carry Write permission; this one sits after
         ' the date columns, before the client and period columns.
         Grid_Columns.PostSeparator133467 = New GridColumn("PostSeparator133467", ColumnType.IsSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ClientName = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTNAME, ColumnType.IsText, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 50, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.InvoiceTypeName = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICETYPENAME, ColumnType.IsText, "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 15, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.InvoiceFrequencyName = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICEFREQUENCYNAME, ColumnType.IsText, "Frequency", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Period columns reuse the date pattern and the two-line caption, placing "Period" above
         ' "From Date" and "To Date".
         Grid_Columns.FromDate = New GridColumn(Silos.ClientInvoice_List.Fields.FROMDATE, ColumnType.IsText, "Period" + Chr(13) + Chr(10) + "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

         Grid_Columns.ToDate = New GridColumn(Silos.ClientInvoice_List.Fields.TODATE, ColumnType.IsText, "Period" + Chr(13) + Chr(10) + "To Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)



         ' "c2" is the .NET currency format with two decimals in the current culture, so 1234.5
         ' shows as 1,234.50 with that culture's symbol and separators; it is right-aligned like
         ' the version and order number columns.
         Grid_Columns.TotalPriceExcVAT = New GridColumn(Silos.ClientInvoice_List.Fields.TOTALPRICEEXCVAT, ColumnType.IsNumeric, "Total Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

         ' Separates the total from the invoicing requirement, invoice group and order columns
         ' that follow.
         Grid_Columns.PreSeparator133481 = New GridColumn("PreSeparator133481", ColumnType.IsSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.ClientInvoiceGroupTypeName = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTINVOICEGROUPTYPENAME, ColumnType.IsText, "Invoice" + Chr(13) + Chr(10) + "Requirement", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.ClientInvoiceGroupName = New GridColumn(Silos.ClientInvoice_List.Fields.CLIENTINVOICEGROUPNAME, ColumnType.IsText, "Client" + Chr(13) + Chr(10) + "Invoice Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Formatted like the version number: integer patterns, width 60 and right alignment.
         Grid_Columns.SalesOrderNo = New GridColumn(Silos.ClientInvoice_List.Fields.SALESORDERNO, ColumnType.IsNumeric, "Consignment" + Chr(13) + Chr(10) + "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

         ' Pinned right together with the status and edit columns, so in Telerik's grid these
         ' three stay in view when the other columns scroll horizontally.
         Grid_Columns.PreSeparator133460 = New GridColumn("PreSeparator133460", ColumnType.IsSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Write,
               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         Grid_Columns.InvoiceStatusName = New GridColumn(Silos.ClientInvoice_List.Fields.INVOICESTATUSNAME, ColumnType.IsText, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Write,
               False, False, False, False, 50, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' The only IsButton column and the only one whose first boolean flag is True; its ">>"
         ' caption, width 29 and Read permission set it apart from the Write permission of the
         ' data columns.
         Grid_Columns.EditClientInvoiceButton = New GridColumn("GRID_EDITCLIENTINVOICEBUTTON", ColumnType.IsButton, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read,
               True, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' The grid receives the Grid_Columns type rather than a list of columns, plus the Silos
         ' CLIENTINVOICEID constant that also names the ClientInvoiceID column, and the shared
         ' "Client Invoices" group string.
         Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ClientInvoice_List.Fields.CLIENTINVOICEID, PermissionType.Read, False, False, True, False, False, False, "Client Invoices", False, Nothing, Nothing, Nothing, False, False)
         ' The strip holds just the one grid tab, and its "Grid" argument matches GridTab's Name.
         Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")


         ' Must stay after Tabs is assigned, since Tabs is Nothing before that and the call would
         ' fail; this is the constructor's only use of _cfg.
         Tabs.UseCustomKeyHandlers(_cfg)


      End Sub

   End Class

End Namespace
