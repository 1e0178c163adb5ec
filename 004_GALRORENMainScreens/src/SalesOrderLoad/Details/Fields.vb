' Builds, in one constructor pass, the controls of a consignment load details screen: header
' labels, two tabs, the save, cancel and load-level buttons, the labelled entry controls, a
' consignment order grid, and the tab strip that holds the tabs. The buttons, tabs, entry controls
' and their labels, apart from the main cancel button, are tagged with the "Consignment Loads"
' security group, and each entry control also gets a Read or Write design permission. Grid columns
' are stored as Shared properties of a nested structure and assigned before the grid is created
' from that structure's type, so those assignments must stay above the grid construction. Load
' state and identifiers are exposed as nullable properties that start unset.
Imports RalnoRo.WinForms.Components
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLoad.Details

    ''' <summary>
    ''' Holds the screen's controls as public properties so other code can place and bind them; the
    ''' constructor creates every control that the properties expose.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept from the constructor argument and used at the end of construction to hook the tab
        ''' strip's key handling.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Nullable with a fixed default; nothing in this class reads it, so any meaning comes from
        ''' the code that consumes IFields.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5608

        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property SalesOrderTab As Tab

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property CancelSalesOrderLoadButton As Button
        Public Property SalesOrder_AddSalesOrderButton As Button

        ''' <summary>
        ''' Nullable so that "not yet known" (Nothing) stays distinct from False; the constructor
        ''' never sets these four flags.
        ''' </summary>
        Public Property IsCancelled As Boolean? = Nothing
        Public Property IsComplete As Boolean? = Nothing
        Public Property IsDelivered As Boolean? = Nothing
        Public Property IsDeliveredPartial As Boolean? = Nothing

        ''' <summary>
        ''' Start as Nothing and are not filled by the constructor, so code reading them must expect
        ''' Nothing until a load has been assigned.
        ''' </summary>
        Public Property LoadFullName As String = Nothing
        Public Property SalesOrderLoadID As Integer? = Nothing
        Public Property TrafficLightID As Integer? = Nothing

        Public Property AddedTextTextBox_Label As Label
        Public Property AddedTextTextBox As NonMaskedTextBox
        Public Property CancelledTextTextBox_Label As Label
        Public Property CancelledTextTextBox As NonMaskedTextBox
        Public Property DriverNameTextBox_Label As Label
        Public Property DriverNameTextBox As NonMaskedTextBox
        Public Property HaulierBookingRefTextBox_Label As Label
        Public Property HaulierBookingRefTextBox As NonMaskedTextBox
        Public Property LoadNoTextTextBox_Label As Label
        Public Property LoadNoTextTextBox As NonMaskedTextBox
        Public Property LoadTypeIDComboBox_Label As Label
        Public Property LoadTypeIDComboBox As ComboBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property OriginatorClientNameTextTextBox_Label As Label
        Public Property OriginatorClientNameTextTextBox As NonMaskedTextBox
        Public Property SalesOrderLoadStatusNameTextBox_Label As Label
        Public Property SalesOrderLoadStatusNameTextBox As NonMaskedTextBox
        Public Property ScheduledCollectionDateDatePicker_Label As Label
        Public Property ScheduledCollectionDateDatePicker As DatePicker
        Public Property ScheduledDeliveryDateDatePicker_Label As Label
        Public Property ScheduledDeliveryDateDatePicker As DatePicker
        Public Property VehicleRegTextBox_Label As Label
        Public Property VehicleRegTextBox As NonMaskedTextBox
        Public Property HaulierIDComboBox_Label As Label
        Public Property HaulierIDComboBox As ComboBox

        Public Property SalesOrderGrid As Grid
        ''' <summary>
        ''' The column properties are Shared, so there is one set per application rather than one
        ''' per Fields instance; creating a second Fields replaces the columns seen by every
        ''' instance and by any grid built from this type.
        ''' </summary>
        Friend Structure SalesOrderGrid_Columns
            ''' <summary>
            ''' The six COLUMN_* entries are built with their own names as keys, no caption and
            ''' PermissionType.None, unlike the data columns below, which are keyed by list field
            ''' names.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Built as a Boolean column and later passed as the final argument of
            ''' RemoveSalesOrderButton, so it must be assigned before that button column.
            ''' </summary>
            Public Shared Property IsNotDelivered As GridColumn

            ''' <summary>
            ''' Identifier columns keyed by list field names, with no caption, no width and
            ''' PermissionType.None.
            ''' </summary>
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLoadID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property OriginatorClientName As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property IsChargeable As GridColumn
            Public Shared Property ScheduledCollectionDate As GridColumn
            Public Shared Property ScheduledDeliveryDate As GridColumn
            Public Shared Property ActualDeliveryDateTime As GridColumn
            Public Shared Property WeighbridgeTicketName As GridColumn
            Public Shared Property UnloadedWeight As GridColumn
            Public Shared Property ExpectedPalletCount As GridColumn
            Public Shared Property DeliveryPalletCount As GridColumn
            ''' <summary>
            ''' A Separator-type column pinned right, placed ahead of the other right-pinned columns
            ''' (status, remove and edit).
            ''' </summary>
            Public Shared Property PreSeparator125800 As GridColumn
            Public Shared Property SalesOrderStatusName As GridColumn
            Public Shared Property RemoveSalesOrderButton As GridColumn

            ''' <summary>
            ''' Its column carries a different security group from the others, so access to it is
            ''' governed separately from the rest of the grid.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As GridColumn

        End Structure

        ''' <summary>
        ''' Order matters in two places: IsNotDelivered must exist before RemoveSalesOrderButton
        ''' refers to it, and all columns must be assigned before the grid is built from the column
        ''' structure's type.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' The title is fixed here; the subtitle below is created with no caption, so its text
            ' must be set later.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Consignment Load Details"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is composed once, at construction, from the current user's display name
            ' and role, so it does not follow later changes to the current user.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The name "Main" must match the initial-tab argument passed to the TabStrip at the
            ' end of the constructor.
            MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
            MainTab.ControlPermissions.SecurityGroup = "Consignment Loads"

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Unlike the cancel button, it is flagged as a data action and carries the security
            ' group.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Loads"
            SalesOrderTab = New Tab With {.Name = "SalesOrder", .Caption = "Consignment Orders"}
            SalesOrderTab.ControlPermissions.SecurityGroup = "Consignment Loads"

            ' The ampersand sits on "n" rather than "C", so this caption's marked letter differs
            ' from the "&Cancel" caption of the main cancel button.
            CancelSalesOrderLoadButton = New Button With {.Caption = "Ca&ncel Load", .Name = "CancelSalesOrderLoad", .Height = 29, .IsDataAction = True}
            CancelSalesOrderLoadButton.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' Shorter than the other buttons (23 rather than 29), matching the height of the entry
            ' controls.
            SalesOrder_AddSalesOrderButton = New Button With {.Caption = "&Add Order", .Name = "AddSalesOrder", .Height = 23, .IsDataAction = True}

            SalesOrder_AddSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' Read-only entries (Added, Cancelled, Load No, Originator, Status) get
            ' PermissionType.Read and no MaxLength; editable ones get PermissionType.Write, and
            ' the free-text ones also get a MaxLength.
            AddedTextTextBox = New NonMaskedTextBox With {.Name = "AddedTextTextBox", .Height = 23}
            AddedTextTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            AddedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            AddedTextTextBox_Label = New Label With {.Caption = "Added:"}
            AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            CancelledTextTextBox = New NonMaskedTextBox With {.Name = "CancelledTextTextBox", .Height = 23}
            CancelledTextTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            CancelledTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            CancelledTextTextBox_Label = New Label With {.Caption = "Cancelled:"}
            CancelledTextTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' MaxLength limits input to 50 characters; the booking ref allows 25 and the vehicle
            ' reg 15.
            DriverNameTextBox = New NonMaskedTextBox With {.Name = "DriverNameTextBox", .Height = 23, .MaxLength = 50}
            DriverNameTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            DriverNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            DriverNameTextBox_Label = New Label With {.Caption = "Driver Name:"}
            DriverNameTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            HaulierBookingRefTextBox = New NonMaskedTextBox With {.Name = "HaulierBookingRefTextBox", .Height = 23, .MaxLength = 25}
            HaulierBookingRefTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            HaulierBookingRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            HaulierBookingRefTextBox_Label = New Label With {.Caption = "Haulier Booking Ref:"}
            HaulierBookingRefTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            LoadNoTextTextBox = New NonMaskedTextBox With {.Name = "LoadNoTextTextBox", .Height = 23}
            LoadNoTextTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            LoadNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            LoadNoTextTextBox_Label = New Label With {.Caption = "Load No:"}
            LoadNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' This is the only control marked IsRequired, and its label alone carries the trailing
            ' " *" that flags a required field.
            LoadTypeIDComboBox = New ComboBox With {.Name = "LoadTypeIDComboBox", .IsRequired = True, .Height = 23}
            LoadTypeIDComboBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            LoadTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            LoadTypeIDComboBox_Label = New Label With {.Caption = "Load Type: *"}
            LoadTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' Multi-line with a 250000-character limit, though it starts at the single-line height
            ' of 23.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .Height = 23, .MaxLength = 250000, .IsMultiLine = True}
            NotesTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            OriginatorClientNameTextTextBox = New NonMaskedTextBox With {.Name = "OriginatorClientNameTextTextBox", .Height = 23}
            OriginatorClientNameTextTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            OriginatorClientNameTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            OriginatorClientNameTextTextBox_Label = New Label With {.Caption = "Originator:"}
            OriginatorClientNameTextTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            SalesOrderLoadStatusNameTextBox = New NonMaskedTextBox With {.Name = "SalesOrderLoadStatusNameTextBox", .Height = 23}
            SalesOrderLoadStatusNameTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            SalesOrderLoadStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            SalesOrderLoadStatusNameTextBox_Label = New Label With {.Caption = "Status:"}
            SalesOrderLoadStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' The min and max literals repeat the same number for day and month, so CDate reads
            ' them identically under day-first and month-first cultures; the display format is
            ' day-first.
            ScheduledCollectionDateDatePicker = New DatePicker With {.Name = "ScheduledCollectionDateDatePicker", .Height = 23, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy"}
            ScheduledCollectionDateDatePicker.ControlPermissions.SecurityGroup = "Consignment Loads"
            ScheduledCollectionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
            ScheduledCollectionDateDatePicker_Label = New Label With {.Caption = "Scheduled Pickup Date:"}
            ScheduledCollectionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' Same range and format as the pickup date picker; the two captions say "Pickup" and
            ' "Arrival" while the control names say Collection and Delivery.
            ScheduledDeliveryDateDatePicker = New DatePicker With {.Name = "ScheduledDeliveryDateDatePicker", .Height = 23, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy"}
            ScheduledDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Consignment Loads"
            ScheduledDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
            ScheduledDeliveryDateDatePicker_Label = New Label With {.Caption = "Scheduled Arrival Date:"}
            ScheduledDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            VehicleRegTextBox = New NonMaskedTextBox With {.Name = "VehicleRegTextBox", .Height = 23, .MaxLength = 15}
            VehicleRegTextBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            VehicleRegTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            VehicleRegTextBox_Label = New Label With {.Caption = "Vehicle Reg:"}
            VehicleRegTextBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"
            ' Editable but not required, so its label has no asterisk, unlike the load type combo.
            HaulierIDComboBox = New ComboBox With {.Name = "HaulierIDComboBox", .Height = 23}
            HaulierIDComboBox.ControlPermissions.SecurityGroup = "Consignment Loads"
            HaulierIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            HaulierIDComboBox_Label = New Label With {.Caption = "Haulier:"}
            HaulierIDComboBox_Label.ControlPermissions.SecurityGroup = "Consignment Loads"

            ' Each column takes a long positional argument list; the first is the key (a literal
            ' here, a list field name for data columns), then the column type, caption, width, pin
            ' position and permission.
            SalesOrderGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only left-pinned column, given a fixed width of 21.
            SalesOrderGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Boolean column keyed by the list's ISNOTDELIVERED field, with no caption or width.
            SalesOrderGrid_Columns.IsNotDelivered = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.ISNOTDELIVERED, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderGrid_Columns.SalesOrderID = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.SalesOrderLoadID = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SALESORDERLOADID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.TrafficLightID = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Numeric, right-aligned and 60 wide, with a caption split over two lines by
            ' vbNewLine; the two trailing format strings show the number with no separators or
            ' decimals.
            SalesOrderGrid_Columns.SalesOrderNo = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SALESORDERNO, ColumnType.Numeric, "Consignment" & vbNewLine & "Order No", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The text columns take the security group in the fourteenth argument, while the
            ' numeric and date columns leave the eleventh argument as Nothing.
            SalesOrderGrid_Columns.ConsignmentClientName = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbNewLine & "Client", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.OriginatorClientName = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.ORIGINATORCLIENTNAME, ColumnType.Text, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.LocationName = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.LOCATIONNAME, ColumnType.Text, "Delivery" & vbNewLine & "Location", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderGrid_Columns.IsChargeable = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.ISCHARGEABLE, ColumnType.Boolean, "Transport" & vbNewLine & "Chargeable?", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Typed as Text yet given "dd MMM yyyy" format strings, and centred; the actual
            ' arrival column below adds hours and minutes and is wider (140) to fit them.
            SalesOrderGrid_Columns.ScheduledCollectionDate = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SCHEDULEDCOLLECTIONDATE, ColumnType.Text, "Scheduled" & vbNewLine & "Pickup Date", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            SalesOrderGrid_Columns.ScheduledDeliveryDate = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SCHEDULEDDELIVERYDATE, ColumnType.Text, "Scheduled" & vbNewLine & "Arrival Date", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            SalesOrderGrid_Columns.ActualDeliveryDateTime = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.ACTUALDELIVERYDATETIME, ColumnType.Text, "Actual Arrival" & vbNewLine & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            SalesOrderGrid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.WEIGHBRIDGETICKETNAME, ColumnType.Text, "Receipt" & vbNewLine & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 20, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' One of three columns with ColumnSummaryType.Sum; the weight total uses the same
            ' grouped format with up to three decimals as the cells.
            SalesOrderGrid_Columns.UnloadedWeight = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.UNLOADEDWEIGHT, ColumnType.Numeric, "Unloaded" & vbNewLine & "Weight (kg)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The pallet count columns sum with "n0", giving whole numbers with group separators
            ' for both cells and totals.
            SalesOrderGrid_Columns.ExpectedPalletCount = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.EXPECTEDPALLETCOUNT, ColumnType.Numeric, "Expected" & vbNewLine & "No of Pallets", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SalesOrderGrid_Columns.DeliveryPalletCount = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.DELIVERYPALLETCOUNT, ColumnType.Numeric, "No of" & vbNewLine & "Pallets", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Pinned right with a width of 5 and carries no data field.
            SalesOrderGrid_Columns.PreSeparator125800 = New GridColumn("PreSeparator125800", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned right alongside the remove and edit buttons.
            SalesOrderGrid_Columns.SalesOrderStatusName = New GridColumn(SalesOrder_SalesOrderLoadList.Fields.SALESORDERSTATUSNAME, ColumnType.Text, "Order Status", Nothing, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Write-permission button column pinned right; it is the only column built with True
            ' in the eighth argument, and the only one given another column (IsNotDelivered) as
            ' its last argument, which is why that column is created first.
            SalesOrderGrid_Columns.RemoveSalesOrderButton = New GridColumn("SALESORDERGRID_REMOVESALESORDERBUTTON", ColumnType.Button, "Remove Order", 95, PinnedColumnPosition.Right, PermissionType.Write, False, True, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, SalesOrderGrid_Columns.IsNotDelivered)

            ' Also a Write-permission button pinned right, but with True in the seventh argument
            ' instead of the eighth and no linked column; its caption is just ">>".
            SalesOrderGrid_Columns.EditSalesOrderButton = New GridColumn("SALESORDERGRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "Consignment Order Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid gets the column structure's type rather than a list of columns, uses the
            ' list's SALESORDERID field as its key, and takes Write permission under the
            ' "Consignment Loads" group.
            SalesOrderGrid = New Grid("SalesOrderGrid", GetType(Fields.SalesOrderGrid_Columns), SalesOrder_SalesOrderLoadList.Fields.SALESORDERID, PermissionType.Write, False, False, True, False, False, False, "Consignment Loads", False, Nothing, Nothing, Nothing, False, False)

            ' The list order fixes the tab order (main details first, then consignment orders),
            ' and "Main" picks the tab whose Name matches.
            Tabs = New TabStrip(New List(Of Tab)({MainTab, SalesOrderTab}), "Main")
            ' Needs the configuration stored at the start of the constructor, so it runs last,
            ' after the tab strip exists.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub
    End Class

End Namespace
