' Builds every control for the consignment order list screen: the header and filter panel labels
' and buttons, one filter control plus caption label for each filter, the grid with its column
' definitions, and a strip holding a single tab. All of this happens in the constructor, in a
' fixed order, with no other methods. Column definitions are stored as shared properties of the
' nested Grid_Columns structure, and the grid is built last from that structure's type. Access is
' set on three levels: a design permission type, a named security group, and an extra permission
' type applied only when the running instance is Prirolor. The constructor reads the current user
' and the app instance, so both must be available before it runs.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Generic
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace SalesOrder.List
	''' <summary>
	''' Provides UI fields of <see cref="List.Screen"/>.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Declarations"

		''' <summary>
		''' Configuration passed to the constructor and kept for the life of the object. Within this
		''' class it is read only once, when the tab strip is given its key handlers at the end of
		''' the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Common Properties"

		''' <summary>
		''' Header, filter panel and validation controls shared by list screens; the constructor
		''' assigns every one of them, so none is Nothing once it returns.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		Public Property HeaderPanelUserInfoLabel As Label
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		''' <summary>
		''' Caption starts as an empty string, so the label shows nothing until other code writes a
		''' message into it.
		''' </summary>
		Public Property Filter_ValidationLabel As Label


		''' <summary>
		''' The only property with an initializer, a fixed screen ID. Because it is a nullable
		''' Integer, code reading it must still allow for Nothing if it is ever cleared.
		''' </summary>
		Public Property AppScreenID As Integer? = 4045

#End Region

#Region "Fields"


#Region "GridTab"
		''' <summary>
		''' Built from a one-item list holding GridTab, so the strip shows a single tab; it is
		''' assigned last in the constructor because it needs GridTab to exist.
		''' </summary>
		Public Property Tabs As TabStrip

		Public Property GridTab As Tab
		Public Property AddSalesOrderButton As Button
		Public Property ExportReportButton As Button
		''' <summary>
		''' Free-text filter, with a label that says it searches by consignment number or receipt
		''' reference; the receipt reference appears in the grid as the WeighbridgeTicketName
		''' column.
		''' </summary>
		Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
		Public Property DBSearchTextFilterTextBox_Label As Label
		Public Property SalesOrderLoadIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Plain nullable value with no control behind it, kept beside the load selector. Nothing
		''' in this class assigns it, so it is Nothing after construction.
		''' </summary>
		Public Property SalesOrderLoadID As Integer?
		Public Property SalesOrderLoadIDFilterSelector_Button As Button
		Public Property SalesOrderLoadIDFilterSelector_Label As Label
		''' <summary>
		''' Each ID filter from here down has a hidden grid column with the same ID name
		''' (FilterSalesOrderStatusID, ConsignmentClientID and so on), so a filter and its column
		''' can be matched by name.
		''' </summary>
		Public Property FilterSalesOrderStatusIDFilterComboBox As ComboBox
		Public Property FilterSalesOrderStatusIDFilterComboBox_Label As Label
		Public Property ConsignmentClientIDFilterComboBox As ComboBox
		Public Property ConsignmentClientIDFilterComboBox_Label As Label
		Public Property OriginatorClientIDFilterComboBox As ComboBox
		Public Property OriginatorClientIDFilterComboBox_Label As Label
		Public Property LocationIDFilterComboBox As ComboBox
		Public Property LocationIDFilterComboBox_Label As Label
		Public Property SalesOrderTypeIDFilterComboBox As ComboBox
		Public Property SalesOrderTypeIDFilterComboBox_Label As Label
		Public Property ClientInvoiceGroupTypeIDFilterComboBox As ComboBox
		Public Property ClientInvoiceGroupTypeIDFilterComboBox_Label As Label
		Public Property ClientInvoiceGroupIDFilterComboBox As ComboBox
		Public Property ClientInvoiceGroupIDFilterComboBox_Label As Label
		''' <summary>
		''' The from and to pickers share one setup; their labels call them arrival dates, the same
		''' caption used by the visible CompositeDeliveryDate grid column.
		''' </summary>
		Public Property DeliveryFromDateFilterDatePicker As DatePicker
		Public Property DeliveryFromDateFilterDatePicker_Label As Label
		Public Property DeliveryToDateFilterDatePicker As DatePicker
		Public Property DeliveryToDateFilterDatePicker_Label As Label
		Public Property IsChargeableFilterCheckBox As CheckBox
		Public Property IsChargeableFilterCheckBox_Label As Label

		''' <summary>
		''' Assigned near the end of the constructor, after every Grid_Columns property has a value.
		''' </summary>
		Public Property Grid As Grid

		''' <summary>
		''' Every member is Shared, so the column set belongs to the type, not to one Fields object.
		''' Each constructor call replaces all of them, and after two screens are built both see the
		''' second call's columns.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property CanHaveDelivery As GridColumn
			Public Shared Property ClientInvoiceGroupID As GridColumn
			Public Shared Property ClientInvoiceGroupTypeID As GridColumn
			Public Shared Property ConsignmentClientID As GridColumn
			Public Shared Property FilterSalesOrderStatusID As GridColumn
			Public Shared Property LocationID As GridColumn
			Public Shared Property OriginatorClientID As GridColumn
			Public Shared Property SalesOrderID As GridColumn
			Public Shared Property SalesOrderLoadID As GridColumn
			Public Shared Property SalesOrderTypeID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property SalesOrderNo As GridColumn
			''' <summary>
			''' Separator names carry a number suffix and use literal strings, unlike the data
			''' columns, which take their names from SalesOrder_List.Fields constants.
			''' </summary>
			Public Shared Property PostSeparator102350 As GridColumn
			Public Shared Property ConsignmentClientName As GridColumn
			Public Shared Property OriginatorClientName As GridColumn
			Public Shared Property RepatriatedFromClientName As GridColumn
			Public Shared Property LocationName As GridColumn
			Public Shared Property SalesOrderTypeName As GridColumn
			Public Shared Property LoadNo As GridColumn
			Public Shared Property IsChargeable As GridColumn
			Public Shared Property OrderDate As GridColumn
			Public Shared Property ScheduledCollectionDate As GridColumn
			Public Shared Property CompositeDeliveryDate As GridColumn
			Public Shared Property WeighbridgeTicketName As GridColumn
			Public Shared Property UnloadedWeight As GridColumn
			Public Shared Property ClientInvoiceGroupTypeName As GridColumn
			Public Shared Property ClientInvoiceGroupName As GridColumn
			Public Shared Property ExpectedPalletCount As GridColumn
			Public Shared Property DeliveryPalletCount As GridColumn
			Public Shared Property SalesOrderLineCheckedInCount As GridColumn
			Public Shared Property SalesOrderLineAllOriginalAssetCount As GridColumn
			Public Shared Property IsNonConforming As GridColumn
			Public Shared Property PreSeparator111435 As GridColumn
			Public Shared Property ShortOrderNotes As GridColumn
			Public Shared Property PreSeparator103133 As GridColumn
			Public Shared Property SalesOrderStatusName As GridColumn
			Public Shared Property EditSalesOrder_DeliveryButton As GridColumn
			Public Shared Property EditSalesOrderButton As GridColumn
		End Structure
#End Region

#End Region

#Region "Ctor"

		''' <summary>
		''' Initializes a new instance of the <see cref="Fields"/> class.
		''' </summary>
		Public Sub New(configuration As Configuration)
			' Stored first because UseCustomKeyHandlers at the end of the constructor reads it.
			_cfg = configuration

			' Title has a fixed caption; the subtitle below is created with a font and colour but
			' no caption, so other code supplies its text.
			Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Consignment Orders"}

			Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

			' Caption is built once from WFSV.CurrentUser as "name - role". A later change of user
			' does not update it, and if CurrentUser is Nothing here, reading DisplayName throws a
			' NullReferenceException.
			Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

			Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White}

			' Same caption as the expanded label but drawn vertically; one label exists for each
			' panel state, so both must be kept in step if the caption changes.
			Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}


			' The collapse and expand buttons form a pair, and like the other panel buttons they
			' use a height of 29.
			Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			' The ampersand marks the access-key letter in WinForms captions: F for Filter and L
			' for Clear, which avoids a clash with the F already used.
			Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' Bold 8-point label in light yellow (RGB 255, 247, 91), started empty like its
			' property note says.
			Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

			' Labels for the panel get ReadWrite at design level but no security group, so they
			' carry no named-group check.
			Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' The Name "Grid" must stay equal to the second argument passed to TabStrip at the end
			' of the constructor; renaming one without the other breaks that match.
			Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Consignment Orders"}
			Me.GridTab.ControlPermissions.SecurityGroup = "Consignment Order List"

			' Adding an order is flagged as a data action and has its own "Add" security group,
			' while the export button below is not a data action and shares the list's security
			' group.
			Me.AddSalesOrderButton = New Button With {.Caption = "&Add Consignment Order", .Name = "AddSalesOrder", .Height = 29, .IsDataAction = True}
			Me.AddSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Add"

			Me.ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
			Me.ExportReportButton.ControlPermissions.SecurityGroup = "Consignment Order List"

			' Marked IsFilter and given only a design permission, with no security group; the
			' placeholder text stands in for a caption inside the box.
			Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}

			Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.DBSearchTextFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Consignment No / Receipt Ref:"}
			Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' The load selector is the one filter whose text box, label and button belong to the
			' "Consignment Loads" group. Its text box and label are ReadOnly at design level,
			' unlike the ReadWrite filters around it.
			Me.SalesOrderLoadIDFilterSelector = New NonMaskedTextBox With {.Name = "SalesOrderLoadIDFilterSelector", .IsFilter = True, .Height = 23}

			Me.SalesOrderLoadIDFilterSelector.ControlPermissions.SecurityGroup = "Consignment Loads"
			Me.SalesOrderLoadIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly


			Me.SalesOrderLoadIDFilterSelector_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Consignment Load:"}
			Me.SalesOrderLoadIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			' This button sets no Height, unlike every other button in the constructor, which uses
			' 29.
			Me.SalesOrderLoadIDFilterSelector_Button = New Button With {.Caption = ">>"}
			Me.SalesOrderLoadIDFilterSelector_Button.ControlPermissions.SecurityGroup = "Consignment Loads"


			' The combo filters from here on repeat one pattern: a named IsFilter combo of height
			' 23 with ReadWrite design permission, followed by a white IsFilterLabel label also
			' set ReadWrite.
			Me.FilterSalesOrderStatusIDFilterComboBox = New ComboBox With {.Name = "FilterSalesOrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.FilterSalesOrderStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Order Status:"}
			Me.FilterSalesOrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			Me.ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Consignment Client:"}
			Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			Me.OriginatorClientIDFilterComboBox = New ComboBox With {.Name = "OriginatorClientIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.OriginatorClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.OriginatorClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Originator:"}
			Me.OriginatorClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			Me.LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Delivery Location:"}
			Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			Me.SalesOrderTypeIDFilterComboBox = New ComboBox With {.Name = "SalesOrderTypeIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.SalesOrderTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.SalesOrderTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Consignment Order Type:"}
			Me.SalesOrderTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' The invoice requirement filter pairs with the hidden ClientInvoiceGroupTypeID column
			' and the visible ClientInvoiceGroupTypeName column.
			Me.ClientInvoiceGroupTypeIDFilterComboBox = New ComboBox With {.Name = "ClientInvoiceGroupTypeIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' Under Prirolor the two invoice filters and the chargeable filter are set ReadOnly,
			' not Hide. Their matching grid columns further down are set to Hide instead.
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Me.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
			End If

			Me.ClientInvoiceGroupTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Invoice Requirement:"}
			Me.ClientInvoiceGroupTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			Me.ClientInvoiceGroupIDFilterComboBox = New ComboBox With {.Name = "ClientInvoiceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}

			Me.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Me.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
			End If

			Me.ClientInvoiceGroupIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Invoice Group:"}
			Me.ClientInvoiceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' Uses a day-first "dd/MM/yyyy" pattern; the min and max values are given as strings
			' in that same day-first order, so both limits are read as day, month, year.
			Me.DeliveryFromDateFilterDatePicker = New DatePicker With {.Name = "DeliveryFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}

			Me.DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.DeliveryFromDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Arrival From Date:"}
			Me.DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' Same format and limits as the from picker, so the two pickers accept the same range.
			Me.DeliveryToDateFilterDatePicker = New DatePicker With {.Name = "DeliveryToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}

			Me.DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			Me.DeliveryToDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Arrival To Date:"}
			Me.DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' Checkbox filter matching the IsChargeable grid column, which shows as a checkbox
			' too.
			Me.IsChargeableFilterCheckBox = New CheckBox With {.Name = "IsChargeableFilterCheckBox", .IsFilter = True, .Height = 23}

			Me.IsChargeableFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' The chargeable filter becomes ReadOnly under Prirolor, while the IsChargeable column
			' further down is hidden there.
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Me.IsChargeableFilterCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
			End If

			Me.IsChargeableFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Transport Chargeable Only?:"}
			Me.IsChargeableFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


			' The six COLUMN_ bookkeeping columns are hidden text columns named by literal
			' strings, so they can be looked up by those names without appearing to the user.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.UnboundText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.UnboundText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.UnboundText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.UnboundText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Differs from the other bookkeeping columns by passing 21 and pinning left, yet it is
			' still created with Hide.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.UnboundText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.UnboundText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Must be assigned before EditSalesOrder_DeliveryButton, which receives this column
			' object as its last argument; moving it below that line would pass Nothing instead.
			Grid_Columns.CanHaveDelivery = New GridColumn(SalesOrder_List.Fields.CANHAVEDELIVERY, ColumnType.UnboundCheckbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden integer ID columns; each takes its name from a SalesOrder_List.Fields
			' constant, which keeps the name equal to the one used elsewhere for the same field.
			Grid_Columns.ClientInvoiceGroupID = New GridColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientInvoiceGroupTypeID = New GridColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPTYPEID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrder_List.Fields.CONSIGNMENTCLIENTID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterSalesOrderStatusID = New GridColumn(SalesOrder_List.Fields.FILTERSALESORDERSTATUSID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationID = New GridColumn(SalesOrder_List.Fields.LOCATIONID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginatorClientID = New GridColumn(SalesOrder_List.Fields.ORIGINATORCLIENTID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Its SALESORDERID constant is also passed to the Grid constructor, so changing this
			' constant changes both the column name and that Grid argument.
			Grid_Columns.SalesOrderID = New GridColumn(SalesOrder_List.Fields.SALESORDERID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderLoadID = New GridColumn(SalesOrder_List.Fields.SALESORDERLOADID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderTypeID = New GridColumn(SalesOrder_List.Fields.SALESORDERTYPEID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(SalesOrder_List.Fields.TRAFFICLIGHTID, ColumnType.UnboundInt, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Pinned left with the separator after it. Both format strings give a plain whole
			' number with no grouping: 42 renders as "42" under both "################0" and "d0".
			' The caption breaks over two lines through vbCrLf.
			Grid_Columns.SalesOrderNo = New GridColumn(SalesOrder_List.Fields.SALESORDERNO, ColumnType.UnboundInt, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			' Pinned left like SalesOrderNo, so it stays between the pinned order number and the
			' scrolling columns.
			Grid_Columns.PostSeparator102350 = New GridColumn("PostSeparator102350", ColumnType.UnboundSeperator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The name columns leave the fourth argument Nothing and pass a number in the eleventh
			' position (50 here), where the numeric columns do the reverse; new text columns
			' should follow the same layout.
			Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrder_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.UnboundText, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginatorClientName = New GridColumn(SalesOrder_List.Fields.ORIGINATORCLIENTNAME, ColumnType.UnboundText, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.RepatriatedFromClientName = New GridColumn(SalesOrder_List.Fields.REPATRIATEDFROMCLIENTNAME, ColumnType.UnboundText, "Repatriated" & vbCrLf & "From Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationName = New GridColumn(SalesOrder_List.Fields.LOCATIONNAME, ColumnType.UnboundText, "Delivery" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderTypeName = New GridColumn(SalesOrder_List.Fields.SALESORDERTYPENAME, ColumnType.UnboundText, "Consignment" & vbCrLf & "Order Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Right-aligned and using the same whole-number formats as SalesOrderNo, so a load
			' number of 42 also shows as "42".
			Grid_Columns.LoadNo = New GridColumn(SalesOrder_List.Fields.LOADNO, ColumnType.UnboundInt, "Load No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			' Prirolor hiding goes through AppInstancePermissionType, separate from the
			' design-level ReadOnly passed in the constructor call. The column object is still
			' created on every instance; only this permission changes. The same pattern repeats
			' for the columns below.
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.LoadNo.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			' A checkbox column centred in its cell; under Prirolor it is hidden while the
			' matching filter checkbox is only made ReadOnly.
			Grid_Columns.IsChargeable = New GridColumn(SalesOrder_List.Fields.ISCHARGEABLE, ColumnType.UnboundCheckbox, "Transport" & vbCrLf & "Chargeable?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.IsChargeable.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			' Built as a text column but given the "dd MMM yyyy" pattern twice, which writes the
			' day, the abbreviated month name and a four-digit year.
			Grid_Columns.OrderDate = New GridColumn(SalesOrder_List.Fields.ORDERDATE, ColumnType.UnboundText, "Order Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.ScheduledCollectionDate = New GridColumn(SalesOrder_List.Fields.SCHEDULEDCOLLECTIONDATE, ColumnType.UnboundText, "Scheduled" & vbCrLf & "Pickup Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.ScheduledCollectionDate.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			Grid_Columns.CompositeDeliveryDate = New GridColumn(SalesOrder_List.Fields.COMPOSITEDELIVERYDATE, ColumnType.UnboundText, "Arrival Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' Captioned "Receipt Ref No"; this is the receipt reference that the super filter
			' label refers to.
			Grid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrder_List.Fields.WEIGHBRIDGETICKETNAME, ColumnType.UnboundText, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Under standard .NET formatting with comma grouping, 12345.678 renders as
			' "12,345.678" with the first pattern, which allows up to three decimals, and as
			' "1.23E+04" with "g3", which keeps three significant digits.
			Grid_Columns.UnloadedWeight = New GridColumn(SalesOrder_List.Fields.UNLOADEDWEIGHT, ColumnType.UnboundInt, "Unloaded" & vbCrLf & "Weight (kg)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.UnloadedWeight.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			Grid_Columns.ClientInvoiceGroupTypeName = New GridColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPTYPENAME, ColumnType.UnboundText, "Invoice" & vbCrLf & "Requirement", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.ClientInvoiceGroupTypeName.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			Grid_Columns.ClientInvoiceGroupName = New GridColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPNAME, ColumnType.UnboundText, "Invoice Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.ClientInvoiceGroupName.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			' Counts use "n0" and a Sum summary, so 12345 renders as "12,345" with no decimals,
			' and the column total uses the same format.
			Grid_Columns.ExpectedPalletCount = New GridColumn(SalesOrder_List.Fields.EXPECTEDPALLETCOUNT, ColumnType.UnboundInt, "Expected" & vbCrLf & "No of Pallets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.ExpectedPalletCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			Grid_Columns.DeliveryPalletCount = New GridColumn(SalesOrder_List.Fields.DELIVERYPALLETCOUNT, ColumnType.UnboundInt, "No of" & vbCrLf & "Pallets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.DeliveryPalletCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			' Unlike the original-asset count on the next line, this count gets no Prirolor Hide,
			' so it stays visible on every instance.
			Grid_Columns.SalesOrderLineCheckedInCount = New GridColumn(SalesOrder_List.Fields.SALESORDERLINECHECKEDINCOUNT, ColumnType.UnboundInt, "Checked" & vbCrLf & "In Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.SalesOrderLineAllOriginalAssetCount = New GridColumn(SalesOrder_List.Fields.SALESORDERLINEALLORIGINALASSETCOUNT, ColumnType.UnboundInt, "Original" & vbCrLf & "Expected Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = Enums.DBAppInstance.Prirolor
				Grid_Columns.SalesOrderLineAllOriginalAssetCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hide
			End If
			' Centred checkbox column like IsChargeable, but with no instance-specific permission.
			Grid_Columns.IsNonConforming = New GridColumn(SalesOrder_List.Fields.ISNONCONFORMING, ColumnType.UnboundCheckbox, "Non-" & vbCrLf & "Conforming?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Not pinned, so it scrolls with the data and only separates the conforming flag from
			' the notes.
			Grid_Columns.PreSeparator111435 = New GridColumn("PreSeparator111435", ColumnType.UnboundSeperator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Passes 103 in the eleventh position, the largest such value among the text columns.
			Grid_Columns.ShortOrderNotes = New GridColumn(SalesOrder_List.Fields.SHORTORDERNOTES, ColumnType.UnboundText, "Order Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Pinned right, marking the start of the right-pinned block of status and the two
			' buttons.
			Grid_Columns.PreSeparator103133 = New GridColumn("PreSeparator103133", ColumnType.UnboundSeperator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Pinned right with the buttons after it, so the status stays in view while the middle
			' columns scroll.
			Grid_Columns.SalesOrderStatusName = New GridColumn(SalesOrder_List.Fields.SALESORDERSTATUSNAME, ColumnType.UnboundText, "Order Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only ReadWrite data column besides the edit button, in its own "Receive"
			' security group. Its last argument is the hidden CanHaveDelivery checkbox column,
			' which must already exist when this line runs.
			Grid_Columns.EditSalesOrder_DeliveryButton = New GridColumn("GRID_EDITSALESORDER_DELIVERYBUTTON", ColumnType.Button, "Receive Consignment >>", 161, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order Receive", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.CanHaveDelivery)
			' A narrow ">>" button in the "Details" security group; it differs from the delivery
			' button in passing True as the seventh argument and taking no column as the last.
			Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Consignment Order Details", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Receives the Grid_Columns type instead of a list, so the columns come from the
			' shared properties set above; this line must stay after all of them.
			Me.Grid = New Grid(NameOf(Grid), GetType(Grid_Columns), SalesOrder_List.Fields.SALESORDERID, PermissionType.ReadWrite, False, False, True, False, False, False, "Consignment Order List", False, Nothing, Nothing, Nothing, False, False)

			' The single-tab list and the "Grid" string tie the strip to GridTab by name.
			Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
			' Called after the strip exists and uses the configuration kept in _cfg, which is why
			' _cfg is assigned first in the constructor.
			Me.Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region
	End Class
End Namespace
