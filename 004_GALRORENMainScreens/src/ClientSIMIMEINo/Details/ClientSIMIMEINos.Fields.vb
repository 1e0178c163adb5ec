' Defines the controls, labels and grid columns for a screen that lists SIM IMEI numbers per
' client, so that other parts of the screen can lay them out and handle their events. The
' constructor builds everything in a fixed order: header labels, filter-pane buttons, the main tab
' and its action buttons, the filter inputs, the shared column definitions and then the grid and
' tab strip. The grid is created only after every column in Grid_Columns has been assigned. The
' tab strip is created last because it needs the main tab and the configuration passed to the
' constructor. The column definitions are Shared, so every new instance overwrites the values left
' by the previous one.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports Telerik.WinControls.UI
Imports GALROREN.Common.SharedVariables
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.ExtensionMethods
Imports RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common.DAL.Silos


Namespace ClientSIMIMEINo.Details
	''' <summary>
	''' Holds every control of the screen as a public WithEvents field, so a handler class can wire
	''' events to them by name; the constructor is the only place they are created.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' Stored by the constructor; in this class it is used only to give the tab strip its
		''' custom key handlers.
		''' </summary>
		Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration


#Region " Filter Fields "

		''' <summary>
		''' Use this to override the system default AppScreenID for this screen. Put this in the Fields class and not in the Layout. It will not get found in the Layout.
		''' </summary>
		''' <remarks></remarks>
		Public Property AppScreenID As Integer? = 5880

#Region " Header "

		''' <summary>
		''' The title caption is fixed in the constructor, the subtitle gets no caption here, and
		''' the user-info caption is built from the current user at construction time.
		''' </summary>
		Public WithEvents HeaderPanelTitleLabel As Label
		Public WithEvents HeaderPanelSubTitleLabel As Label
		Public WithEvents HeaderPanelUserInfoLabel As Label


#End Region

#Region " Filter Pane "

		''' <summary>
		''' The collapse and expand buttons and the two "Filters" labels come in pairs, one for each
		''' state of the filter pane; the filter, clear and validation controls complete the pane.
		''' </summary>
		Public WithEvents FilterPanelExpandedFilterLabel As Label
		Public WithEvents FilterPanelCollapsedFilterLabel As Label
		Public WithEvents FilterPanelCollapseButton As Button
		Public WithEvents FilterPanelExpandButton As Button
		Public WithEvents FilterPanelFilterButton As Button
		Public WithEvents FilterPanelClearButton As Button
		''' <summary>
		''' Starts with an empty caption and is styled bold yellow, so it shows nothing until a
		''' caption is assigned.
		''' </summary>
		Public WithEvents Filter_ValidationLabel As Label

#End Region

#End Region

#Region " Tabs "

		''' <summary>
		''' The tab strip holds only MainTab; the buttons below sit on that tab.
		''' </summary>
		Public WithEvents Tabs As TabStrip
		Public WithEvents MainTab As Tab

#Region " Main Tab "

		''' <summary>
		''' Save and Export are secured by the "Client SIM IMEI Numbers" group, while the two import
		''' buttons use the "Clients" group.
		''' </summary>
		Public WithEvents MainCancelButton As Button
		Public WithEvents MainSaveButton As Button
		Public WithEvents ExportClientSIMIMEIReportButton As Button
		Public WithEvents Main_EditExcelImport_ClientSIMIMEIButton As Button
		Public WithEvents Main_EditClientSIMIMEIButton As Button

#End Region

#End Region

#Region " Layout "

#Region " Filters "

#Region " Pane 2: Filters "

		''' <summary>
		''' This is the only filter marked required, and its label caption ends with an asterisk to
		''' match.
		''' </summary>
		Public WithEvents ClientIDFilterComboBox As ComboBox
		Public WithEvents ClientIDFilterComboBox_Label As Label

		''' <summary>
		''' A free-text search filter with no required flag.
		''' </summary>
		Public WithEvents DBSearchTextFilterTextBox As NonMaskedTextBox
		Public WithEvents DBSearchTextFilterTextBox_Label As Label

		''' <summary>
		''' The from and to date pickers share the same format and the same minimum and maximum
		''' values.
		''' </summary>
		Public WithEvents UsedFromDateFilterDatePicker As DatePicker
		Public WithEvents UsedFromDateFilterDatePicker_Label As Label

		Public WithEvents UsedToDateFilterDatePicker As DatePicker
		Public WithEvents UsedToDateFilterDatePicker_Label As Label

		''' <summary>
		''' Two independent check boxes for used-only and unused-only; nothing in this class stops
		''' both from being ticked at once.
		''' </summary>
		Public WithEvents IsUsedFilterCheckBox As CheckBox
		Public WithEvents IsUsedFilterCheckBox_Label As Label

		Public WithEvents IsUnusedFilterCheckBox As CheckBox
		Public WithEvents IsUnusedFilterCheckBox_Label As Label


#End Region

#End Region
#End Region
#Region "Client ID Parmeter"
		''' <summary>
		''' Nullable and Nothing by default; the constructor never sets it, so it stays Nothing
		''' until other code assigns it.
		''' </summary>
		Public Property ClientID As Integer? = Nothing

		''' <summary>
		''' Both are tri-state flags (Nothing, True, False) left unset by the constructor.
		''' </summary>
		Public Property HasClientSIMIMEIImport As Boolean? = Nothing
		Public Property HasNoClientSIMIMEIImport As Boolean? = Nothing

#End Region
#Region " Grid "

		''' <summary>
		''' Built at the end of the constructor, with Grid_Columns as its column type and the client
		''' SIM IMEI ID as its key column.
		''' </summary>
		Public WithEvents Grid As Grid

		''' <summary>
		''' Every column is a Shared field, so there is one set of definitions per process rather
		''' than per Fields instance; creating a second Fields replaces all of them.
		''' </summary>
		Friend Structure Grid_Columns
			''' <summary>
			''' The COLUMN_* entries use fixed string names instead of data-layer field constants,
			''' and all of them are created as hidden text columns.
			''' </summary>
			Public Shared COLUMN_ISVALID As GridColumn
			Public Shared COLUMN_HASCHANGED As GridColumn
			Public Shared COLUMN_ISDELETED As GridColumn
			Public Shared COLUMN_ERRORFLAG As GridColumn
			Public Shared COLUMN_ERRORBUTTON As GridColumn
			Public Shared COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' These ID columns are bound to data-layer field names and created hidden, so they
			''' carry keys without showing them.
			''' </summary>
			Public Shared AssetID As GridColumn
			Public Shared ClientID As GridColumn
			Public Shared ClientSIMIMEIID As GridColumn

			''' <summary>
			''' Both flags are created hidden. IsUsed is also passed to EditAssetButton, so it must
			''' be assigned before that button.
			''' </summary>
			Public Shared IsUnused As GridColumn
			Public Shared IsUsed As GridColumn
			Public Shared TrafficLightID As GridColumn


			''' <summary>
			''' The visible data columns; each gets a caption and the "Client SIM IMEI Numbers"
			''' security group.
			''' </summary>
			Public Shared ClientName As GridColumn
			Public Shared SIMIMEINo As GridColumn

			Public Shared AssetSerialNo As GridColumn


			''' <summary>
			''' Created as a text column but given "dd MMM yyyy" format strings.
			''' </summary>
			Public Shared UsedDate As GridColumn


			''' <summary>
			''' A button column pinned to the right, secured by the "Assets" group and linked to the
			''' IsUsed column.
			''' </summary>
			Public Shared EditAssetButton As GridColumn

			''' <summary>
			''' A button column captioned "X", pinned to the right.
			''' </summary>
			Public Shared DeleteButton As GridColumn

		End Structure

#End Region

		''' <summary>
		''' Creates every control; the order matters for the columns, the grid and the tabs (see the
		''' comments below).
		''' </summary>
		Public Sub New(ByVal configuration As RalnoRo.WinForms.Base.Configuration)
			_cfg = configuration

#Region " Header "

			' Size 14 white text with a fixed caption.
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "SIM IMEI Numbers"
				}
			' No caption is set, so the label starts empty until other code fills it.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
				}
			' The caption joins the user's display name and role with " - ". It is read once here
			' and does not follow later changes to CurrentUser.
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = CurrentUser.DisplayName & " - " & CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
				}

#End Region

#Region " Filter Pane "

			' Both filter labels show "Filters"; only the collapsed one is turned vertical so it
			' fits the narrow collapsed pane.
			FilterPanelExpandedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White
				}
			FilterPanelCollapsedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical
				}

			' Each button is built as a local variable and cast to BaseControl to set Height
			' before it is stored in its field. All four pane buttons are 29 high.
			Dim collapseButton As New Button With {.Caption = "<<"}
			DirectCast(collapseButton, BaseControl).Height = 29
			FilterPanelCollapseButton = collapseButton

			Dim expandButton As New Button With {.Caption = ">>"}
			DirectCast(expandButton, BaseControl).Height = 29
			FilterPanelExpandButton = expandButton

			' The ampersand in the caption marks the access key, here F for Filter and L for
			' Clear.
			Dim filterButton As New Button With {.Caption = "&Filter"}
			DirectCast(filterButton, BaseControl).Height = 29
			FilterPanelFilterButton = filterButton

			Dim clearButton As New Button With {.Caption = "C&lear"}
			DirectCast(clearButton, BaseControl).Height = 29
			FilterPanelClearButton = clearButton

			' Empty caption, bold size 8, colour given as ARGB with full alpha.
			Filter_ValidationLabel = New Label With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = Color.FromArgb(255, 247, 91)
				}

			' Only the labels get a design permission of Edit here; the pane buttons get none.
			DirectCast(FilterPanelExpandedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit
			DirectCast(FilterPanelCollapsedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit
			DirectCast(Filter_ValidationLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

#End Region

#Region " Tabs "

			' The name "Main" must match the second argument given to the TabStrip below.
			MainTab = New Tab With {.Name = "Main", .Caption = "SIM IMEI Numbers"}
			' Sets the same security group as the save and export buttons and the visible grid
			' columns.
			MainTab.ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"

#Region " Main Tab "

			' DefaultTabStop is turned off for Cancel and Save, so these buttons keep out of the
			' default tab order.
			Dim cancelButton As New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
			DirectCast(cancelButton, BaseControl).Height = 29
			DirectCast(cancelButton, BaseControl).DefaultTabStop = False
			MainCancelButton = cancelButton

			' Save is flagged as a data action and Export is not; the import button is flagged and
			' the view-import button is not.
			Dim saveButton As New Button With {.IsDataAction = True, .Caption = "&Save"}
			DirectCast(saveButton, BaseControl).Height = 29
			DirectCast(saveButton, BaseControl).DefaultTabStop = False
			MainSaveButton = saveButton
			DirectCast(MainSaveButton, BaseControl).ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"

			Dim exportButton As New Button With {.Caption = "Ex&port to Excel", .Name = "ExportClientSIMIMEIReport"}
			DirectCast(exportButton, BaseControl).Height = 29
			exportButton.IsDataAction = False
			ExportClientSIMIMEIReportButton = exportButton
			DirectCast(ExportClientSIMIMEIReportButton, BaseControl).ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"

			' The two import buttons are 23 high, smaller than the 29 used for Save, Cancel and
			' Export.
			Dim importButton As New Button With {.Caption = "Import Client SIM IMEI Num&ber File", .Name = "EditExcelImport_ClientSIMIMEI"}
			DirectCast(importButton, BaseControl).Height = 23
			importButton.IsDataAction = True
			Main_EditExcelImport_ClientSIMIMEIButton = importButton
			DirectCast(Main_EditExcelImport_ClientSIMIMEIButton, BaseControl).ControlPermissions.SecurityGroup = "Clients"

			Dim viewImportButton As New Button With {.Caption = "View Clie&nt SIM IMEI Number Import >>", .Name = "EditClientSIMIMEI"}
			DirectCast(viewImportButton, BaseControl).Height = 23
			viewImportButton.IsDataAction = False
			Main_EditClientSIMIMEIButton = viewImportButton
			DirectCast(Main_EditClientSIMIMEIButton, BaseControl).ControlPermissions.SecurityGroup = "Clients"

#End Region

#End Region

#Region " Filters "

			' Marked as both required and a filter; the other filter inputs are filters only.
			Dim clientComboBox As New ComboBox With {.Name = "ClientIDFilterComboBox"}
			DirectCast(clientComboBox, BaseControl).IsRequired = True
			DirectCast(clientComboBox, BaseControl).IsFilter = True
			DirectCast(clientComboBox, BaseControl).Height = 23
			ClientIDFilterComboBox = clientComboBox
			DirectCast(ClientIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			' Filter labels are flagged with IsFilterLabel and drawn in white to match the pane.
			Dim clientLabel As New Label
			clientLabel.IsFilterLabel = True
			clientLabel.ForeColor = Color.White
			clientLabel.Caption = "Client: *"
			ClientIDFilterComboBox_Label = clientLabel
			DirectCast(ClientIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim searchTextBox As New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox"}
			DirectCast(searchTextBox, BaseControl).IsFilter = True
			DirectCast(searchTextBox, BaseControl).Height = 23
			DBSearchTextFilterTextBox = searchTextBox
			DirectCast(DBSearchTextFilterTextBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim searchLabel As New Label
			searchLabel.IsFilterLabel = True
			searchLabel.ForeColor = Color.White
			searchLabel.Caption = "Search:"
			DBSearchTextFilterTextBox_Label = searchLabel
			DirectCast(DBSearchTextFilterTextBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			' The limits come from CDate on "01/01/1900" and "01/01/2050". Day and month are both
			' 01, so day-first and month-first cultures read the same date. The picker displays
			' with the format dd/MM/yyyy.
			Dim usedFromPicker As New DatePicker With {
				.Name = "UsedFromDateFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050")
				}
			DirectCast(usedFromPicker, BaseControl).IsFilter = True
			DirectCast(usedFromPicker, BaseControl).Height = 23
			UsedFromDateFilterDatePicker = usedFromPicker
			DirectCast(UsedFromDateFilterDatePicker, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim usedFromLabel As New Label
			usedFromLabel.IsFilterLabel = True
			usedFromLabel.ForeColor = Color.White
			usedFromLabel.Caption = "Used From Date:"
			UsedFromDateFilterDatePicker_Label = usedFromLabel
			DirectCast(UsedFromDateFilterDatePicker_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			' Built the same way as the from-date picker, with the same format and limits.
			Dim usedToPicker As New DatePicker With {
				.Name = "UsedToDateFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050")
				}
			DirectCast(usedToPicker, BaseControl).IsFilter = True
			DirectCast(usedToPicker, BaseControl).Height = 23
			UsedToDateFilterDatePicker = usedToPicker
			DirectCast(UsedToDateFilterDatePicker, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim usedToLabel As New Label
			usedToLabel.IsFilterLabel = True
			usedToLabel.ForeColor = Color.White
			usedToLabel.Caption = "Used To Date:"
			UsedToDateFilterDatePicker_Label = usedToLabel
			DirectCast(UsedToDateFilterDatePicker_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			' Filter check boxes are 23 high, like the other filter inputs.
			Dim isUsedCheckBox As New CheckBox With {.Name = "IsUsedFilterCheckBox"}
			DirectCast(isUsedCheckBox, BaseControl).IsFilter = True
			DirectCast(isUsedCheckBox, BaseControl).Height = 23
			IsUsedFilterCheckBox = isUsedCheckBox
			DirectCast(IsUsedFilterCheckBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim isUsedLabel As New Label
			isUsedLabel.IsFilterLabel = True
			isUsedLabel.ForeColor = Color.White
			isUsedLabel.Caption = "Used Only?:"
			IsUsedFilterCheckBox_Label = isUsedLabel
			DirectCast(IsUsedFilterCheckBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			' Built the same way as the used-only check box.
			Dim isUnusedCheckBox As New CheckBox With {.Name = "IsUnusedFilterCheckBox"}
			DirectCast(isUnusedCheckBox, BaseControl).IsFilter = True
			DirectCast(isUnusedCheckBox, BaseControl).Height = 23
			IsUnusedFilterCheckBox = isUnusedCheckBox
			DirectCast(IsUnusedFilterCheckBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

			Dim isUnusedLabel As New Label
			isUnusedLabel.IsFilterLabel = True
			isUnusedLabel.ForeColor = Color.White
			isUnusedLabel.Caption = "Unused Only?:"
			IsUnusedFilterCheckBox_Label = isUnusedLabel
			DirectCast(IsUnusedFilterCheckBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Edit

#End Region

#Region " Grid Columns "

			' The six COLUMN_* columns are all hidden text columns. Only COLUMN_ERRORBUTTON
			' differs: it is pinned left and is the only one that passes a number in the fourth
			' argument.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Column names come from the data-layer field constants, so the grid binds to the same
			' names the data layer uses. ID columns are numbers and the used flags are check
			' boxes.
			Grid_Columns.AssetID = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.ASSETID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientSIMIMEIID = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.CLIENTSIMIMEIID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsUnused = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.ISUNUSED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsUsed = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.ISUSED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Visible columns use PermissionType.View and the "Client SIM IMEI Numbers" group, and
			' they leave the fourth argument as Nothing.
			Grid_Columns.ClientName = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SIMIMEINo = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.SIMIMEINO, ColumnType.Text, "SIM IMEI No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The vbCrLf in the caption splits the header into two lines: "Used in" and "Asset
			' Serial No".
			Grid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.ASSETSERIALNO, ColumnType.Text, "Used in" & vbCrLf & "Asset Serial No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' This column is centred, passes 90 in the fourth argument and gives "dd MMM yyyy"
			' (two-digit day, short month name, four-digit year) in two format slots.
			Grid_Columns.UsedDate = New GridColumn(GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.USEDDATE, ColumnType.Text, "Used Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

			' The last argument is Grid_Columns.IsUsed, which is why IsUsed is assigned above;
			' moving this line earlier would pass Nothing. Its group is "Assets", unlike every
			' other visible column.
			Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, "Asset >>", 68, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsUsed)

			' Pinned right next to the asset button. It sets the eighth argument to True, where
			' the asset button sets the seventh.
			Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#End Region

#Region " Grid "

			' The key column name is the same constant used for Grid_Columns.ClientSIMIMEIID, so
			' the key is one of the defined columns. The grid is built after every column field is
			' set.
			Grid = New Grid(name:="Grid", columnsType:=GetType(Grid_Columns), keyColumnName:=GALROREN.Common.DAL.Silos.ClientSIMIMEI.Fields.CLIENTSIMIMEIID, designPermissionType:=PermissionType.Edit, securityGroup:="Client SIM IMEI Numbers")

#End Region

#Region " Tabs "

			' A one-tab strip whose second argument "Main" matches MainTab.Name.
			Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
			' The only use of the stored configuration in this class.
			Tabs.UseCustomKeyHandlers(_cfg)

#End Region

		End Sub
	End Class
End Namespace
