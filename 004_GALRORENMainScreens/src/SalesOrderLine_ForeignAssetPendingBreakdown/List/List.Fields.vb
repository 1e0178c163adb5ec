' Builds every control and grid column for a read-only list screen of pending foreign assets:
' header labels, a collapsible filter panel with its filter inputs, an export button, and one grid
' placed on a single tab. The constructor does all the work in one pass. It stores the
' configuration, creates the labels and buttons, gives each one a permission type or security
' group, and fills the shared column properties of Grid_Columns. Only then does it pass that
' structure's type to the Grid and wrap the grid tab in a TabStrip. Because the columns live in
' Shared properties, each new Fields instance replaces the column objects that all instances see.
Imports System.Security.Permissions
Imports RalnoRo
Imports RalnoRo.DALUtils
Imports GALROREN.Common.DTO
Imports RalnoRo.BusinessLogicLayer
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList
Imports Telerik.WinControls.UI
Imports ListFields = GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList.Fields


Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept for the life of the object; in this class it is used only when the tab strip is
		''' asked to install its custom key handlers at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Base.Configuration
		''' <summary>
		''' The order of steps matters. Every Grid_Columns property is assigned before
		''' GetType(Grid_Columns) is handed to the Grid, and GridTab exists before the TabStrip list
		''' is built from it; moving either later would give those constructors Nothing values.
		''' </summary>
		Public Sub New(configuration As Base.Configuration)
			'Save configuration object
			_cfg = configuration


			'Header section
			HeaderPanelTitleLabel = New Label With {.Font=WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Foreign Assets (Pending) Breakdown"}
			' Created with no caption, so the subtitle shows nothing until its Caption is
			' assigned.
			HeaderPanelSubTitleLabel = New Label With {.Font=WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption is read from the current user once, at construction, as display name, a
			' spaced hyphen, then role; a role of Manager gives text ending in " - Manager".
			' AutoSize is off with TopRight alignment, so the text sits in the top-right corner of
			' whatever size the label is given rather than the label growing to fit.
			HeaderPanelUserInfoLabel = new Label With {.Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor=System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

			'Filter Panel section
			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font=WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
			' Same caption as the expanded label but drawn vertically, so it can sit in the narrow
			' strip shown when the filter panel is collapsed.
			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font=WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' The collapse and expand buttons carry arrow captions and share the 29 height used by
			' every filter panel button.
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			' The ampersand follows the usual Windows Forms access-key convention, putting F on
			' Filter and L on Clear so the two buttons don't compete for the same key.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' Starts with an empty caption. Color.FromArgb with three arguments takes red, green
			' and blue, so the text is a light yellow that stands out from the white filter
			' labels.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

			'Set Permissions
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			'Tabs
			GridTab = New Tab With {.Name = "Grid", .Caption = "Foreign Assets (Pending) Breakdown"}
			' "Foreign Asset Handling" is the same group string used by the export button, the
			' grid and every visible data column, so all of them follow one group's rights.
			GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

			' Height 29 matches the filter panel buttons. The Name is set explicitly so the button
			' can be found by name, separate from its caption.
			ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29}
			' Marked as not a data action. No other control in this constructor sets this flag.
			ExportReportButton.IsDataAction = False
			ExportReportButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

			' This is the only filter set with IsRequired True. Its label caption ends in an
			' asterisk to show that to the user.
			ConsignmentClientIDFilterComboBox = New ComboBox with {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23} 
			ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
			ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			' The status, asset type and location combos are optional filters with the same shape:
			' a named combo with height 23, Allow_Access, and a white label flagged as a filter
			' label.
			ForeignAssetStatusIDFilterComboBox = New ComboBox with {.Name = "ForeignAssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23} 
			ForeignAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			ForeignAssetStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Foreign Asset Status:"}
			ForeignAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			' Unlike the other filters, this text box and its label get Make_Invisible as their
			' design permission type. It is also paired with a selector button and with the
			' separate nullable SalesOrderID property, not used on its own.
			SalesOrderIDFilterSelector = New NonMaskedTextBox with {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
			SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Make_Invisible
			SalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
			SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Make_Invisible
			' The selector button gets only its caption here. It has no Name, Height or permission
			' setting, so those stay at the control's defaults.
			SalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

			AssetTypeIDFilterComboBox = new ComboBox with {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23} 
			AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
			AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			' A free-text filter. Apart from the sales order text box, it is the only filter that
			' is not a combo box.
			AssetSerialNoFilterTextBox = New NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
			AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			AssetSerialNoFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
			AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			LocationIDFilterComboBox = new ComboBox with {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23} 
			LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access
			LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
			LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Allow_Access

			'Grid columns
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The ID columns take their field names from the list silo's Fields constants, are
			' typed Integer and Make_ReadOnly, and have no header caption. SALESORDERLINEID is
			' also the field name passed to the Grid constructor below.
			Grid_Columns.AssetID = New GridColumn(ListFields.ASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeID = New GridColumn(ListFields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ConsignmentClientID = New GridColumn(ListFields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ForeignAssetStatusID = New GridColumn(ListFields.FOREIGNASSETSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationID = New GridColumn(ListFields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderID = New GridColumn(ListFields.SALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderLineID = New GridColumn(ListFields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(ListFields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The displayed columns share one pattern: a header caption, Make_Invisible as the
			' permission type, and the "Foreign Asset Handling" group. Serial No and the separator
			' after it are the only data columns pinned left, so they stay in place when the grid
			' scrolls sideways.
			Grid_Columns.AssetSerialNo = New GridColumn(ListFields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Separator columns have ColumnType.Separator, no field name of their own and 5 as the
			' fourth argument. Their names must stay distinct because each becomes a separate
			' shared property.
			Grid_Columns.PostSeparator124613 = New GridColumn("PostSeparator124613", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationName = New GridColumn(ListFields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header over two lines, giving "Foreign Asset" above "Status". The
			' other two-line headers below use the same approach.
			Grid_Columns.ForeignAssetStatusName = New GridColumn(ListFields.FOREIGNASSETSTATUSNAME, ColumnType.Text, "Foreign Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 35, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The column is typed Text but still receives two format strings, giving a two-digit
			' day, abbreviated month name, four-digit year and a 24-hour hours:minutes time. It is
			' centre-aligned, unlike the left-aligned text columns around it.
			Grid_Columns.ForeignAssetConsignmentClientEmailSentDateTime = New GridColumn(ListFields.FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME, ColumnType.Text, "Email Sent" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			Grid_Columns.PreSeparator124947 = New GridColumn("PreSeparator124947", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This separator sits before Consignment Client, while the other two sit after their
			' neighbouring columns. Their names reflect that position but the columns are
			' otherwise identical.
			Grid_Columns.ConsignmentClientName = New GridColumn(ListFields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Integer, right-aligned, formatted with "################0" and "d0". Under .NET
			' numeric formatting both print digits with no group separators, so 1234 shows as
			' 1234, and the trailing 0 placeholder makes zero show as 0 rather than blank.
			Grid_Columns.SalesOrderNo = New GridColumn(ListFields.SALESORDERNO, ColumnType.Integer, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			Grid_Columns.OriginatorClientName = New GridColumn(ListFields.ORIGINATORCLIENTNAME, ColumnType.Text, "Originator", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Same date pattern as the email column but without the time part, and again typed
			' Text and centre-aligned.
			Grid_Columns.CompositeDeliveryDate = New GridColumn(ListFields.COMPOSITEDELIVERYDATE, ColumnType.Text, "Arrival" & vbCrLf & "Date", 90, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.PostSeparator124629 = New GridColumn("PostSeparator124629", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The asset description columns that follow (type, model, manufacturer, module serial,
			' badge, label, manufacturer serial) differ only in field, caption and the eleventh
			' argument.
			Grid_Columns.AssetTypeName = New GridColumn(ListFields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetModelName = New GridColumn(ListFields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerName = New GridColumn(ListFields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ModuleSerialNo = New GridColumn(ListFields.MODULESERIALNO, ColumnType.Text, "Module" & vbCrLf & "Serial No", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 20, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.BadgeClientName = New GridColumn(ListFields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LabelClientName = New GridColumn(ListFields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerSerialNo = New GridColumn(ListFields.MANUFACTURERSERIALNO, ColumnType.Text, "Manufacturer" & vbCrLf & "Serial / GUID", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Uses the same two numeric formats as the order number, so a four-digit value prints
			' as plain digits with no group separator.
			Grid_Columns.ManufactureYear = New GridColumn(ListFields.MANUFACTUREYEAR, ColumnType.Integer, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, WinForms.Security.PermissionType.Make_Invisible, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

			'Create multi-button drop down list
			Dim editAssetMenuItem As New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
			Dim editSalesOrderMenuItem As New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
			' Of all the columns here, only this one is pinned right, uses Allow_Access and
			' belongs to "Universal Full Access" rather than "Foreign Asset Handling". Its two
			' menu items are passed in through the list argument.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, WinForms.Security.PermissionType.Allow_Access, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {editAssetMenuItem, editSalesOrderMenuItem}, Nothing, Nothing, Nothing)

			' The Grid receives the Grid_Columns type rather than a list of column objects, so
			' every shared property above must already be assigned. The third argument names the
			' sales order line ID field from the list silo.
			Grid = New Grid("Grid", GetType(Grid_Columns), ListFields.SALESORDERLINEID, WinForms.Security.PermissionType.Allow_Access, False, False, True, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

			'Tab strips
			Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
			' Needs both the configuration saved at the top of the constructor and the finished
			' tab strip, so it has to be the last step. The strip was built with one tab and
			' "Grid", the same string given to GridTab's Name.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Holds no instance data; every member is Shared. The columns therefore belong to the type
		''' rather than to a Fields object, and each constructor call overwrites them with new
		''' GridColumn instances.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property [COLUMN_ISVALID] As GridColumn
			Public Shared Property [COLUMN_HASCHANGED] As GridColumn
			Public Shared Property [COLUMN_ISDELETED] As GridColumn
			Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
			Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
			Public Shared Property [COLUMN_ERRORTEXT] As GridColumn

			Public Shared Property [AssetID] As GridColumn
			Public Shared Property [AssetTypeID] As GridColumn
			Public Shared Property [ConsignmentClientID] As GridColumn
			Public Shared Property [ForeignAssetStatusID] As GridColumn
			Public Shared Property [LocationID] As GridColumn
			Public Shared Property [SalesOrderID] As GridColumn
			Public Shared Property [SalesOrderLineID] As GridColumn
			Public Shared Property [TrafficLightID] As GridColumn

			Public Shared Property [AssetSerialNo] As GridColumn
			Public Shared Property [PostSeparator124613] As GridColumn
			Public Shared Property [LocationName] As GridColumn
			Public Shared Property [ForeignAssetStatusName] As GridColumn
			Public Shared Property [ForeignAssetConsignmentClientEmailSentDateTime] As GridColumn
			Public Shared Property [PreSeparator124947] As GridColumn
			Public Shared Property [ConsignmentClientName] As GridColumn
			Public Shared Property [SalesOrderNo] As GridColumn
			Public Shared Property [OriginatorClientName] As GridColumn
			Public Shared Property [CompositeDeliveryDate] As GridColumn
			Public Shared Property [PostSeparator124629] As GridColumn
			Public Shared Property [AssetTypeName] As GridColumn
			Public Shared Property [AssetModelName] As GridColumn
			Public Shared Property [ManufacturerName] As GridColumn
			Public Shared Property [ModuleSerialNo] As GridColumn
			Public Shared Property [BadgeClientName] As GridColumn
			Public Shared Property [LabelClientName] As GridColumn
			Public Shared Property [ManufacturerSerialNo] As GridColumn
			Public Shared Property [ManufactureYear] As GridColumn
			Public Shared Property [GridDropdownButton] As GridColumn		'Create multi-button drop down list
		End Structure

		''' <summary>
		''' Header labels are created in the constructor. Only the title gets a fixed caption there.
		''' </summary>
		Public Property [HeaderPanelTitleLabel] As Label
		Public Property [HeaderPanelSubTitleLabel] As Label
		Public Property [HeaderPanelUserInfoLabel] As Label

		''' <summary>
		''' These filter panel controls are all created with fixed captions in the constructor. The
		''' validation label is the only one that starts empty.
		''' </summary>
		Public Property [FilterPanelClearButton] As Button
		Public Property [FilterPanelFilterButton] As Button
		Public Property [FilterPanelExpandedFilterLabel] As Label
		Public Property [FilterPanelCollapsedFilterLabel] As Label
		Public Property [FilterPanelCollapseButton] As Button
		Public Property [FilterPanelExpandButton] As Button
		Public Property [Filter_ValidationLabel] As Label
		''' <summary>
		''' Initialised inline, so it already has its value when the constructor body runs. Unlike
		''' the control properties, it is never set in the constructor.
		''' </summary>
		Public Property [AppScreenID] As Integer? = 5572

		''' <summary>
		''' Holds the single grid tab and is set up last, after its custom key handlers are
		''' installed.
		''' </summary>
		Public Property [Tabs] As TabStrip
		Public Property [GridTab] As Tab
		Public Property [ExportReportButton] As Button

		''' <summary>
		''' Each filter control is stored next to its label. The sales order filter also has a
		''' button and a nullable ID property.
		''' </summary>
		Public Property [ConsignmentClientIDFilterComboBox] As ComboBox
		Public Property [ConsignmentClientIDFilterComboBox_Label] As Label
		Public Property [ForeignAssetStatusIDFilterComboBox] As ComboBox
		Public Property [ForeignAssetStatusIDFilterComboBox_Label] As Label
		Public Property [SalesOrderIDFilterSelector] As NonMaskedTextBox
		''' <summary>
		''' Not a control. It starts as Nothing and the constructor does not set it, so any selected
		''' sales order ID reaches it from outside this class.
		''' </summary>
		Public Property [SalesOrderID] As Integer?
		Public Property [SalesOrderIDFilterSelector_Button] As Button
		Public Property [SalesOrderIDFilterSelector_Label] As Label
		Public Property [AssetTypeIDFilterComboBox] As ComboBox
		Public Property [AssetTypeIDFilterComboBox_Label] As Label
		Public Property [AssetSerialNoFilterTextBox] As NonMaskedTextBox
		Public Property [AssetSerialNoFilterTextBox_Label] As Label
		Public Property [LocationIDFilterComboBox] As ComboBox
		Public Property [LocationIDFilterComboBox_Label] As Label
		''' <summary>
		''' Built from Grid_Columns after every column has been assigned, and shown on GridTab.
		''' </summary>
		Public Property [Grid] As Grid
	End Class
End Namespace
