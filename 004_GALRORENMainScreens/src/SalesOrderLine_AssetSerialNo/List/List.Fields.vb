' Builds the controls for a list screen of consignment order lines filtered by asset serial
' number. These are the header and filter-panel labels and buttons, a required serial-number
' filter box, one tab, and a grid whose columns are held as Shared properties of Grid_Columns.
' Everything is created in the constructor, and the order matters: the HasAssetID column must
' exist before the asset menu item that takes it, every column must exist before the Grid is built
' from GetType(Grid_Columns), and GridTab must exist before the TabStrip wraps it. Because the
' columns are Shared, each new Fields instance replaces the column objects seen by every other
' instance.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports As_DAO = GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrderLine_AssetSerialNo.List

	''' <summary>
	''' Holds, as public properties, the controls that the rest of the screen reads and wires up.
	''' Nothing here lays out or binds data; the constructor only creates and configures objects.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept from the constructor argument. In the shown code its only use is handing it to
		''' Tabs.UseCustomKeyHandlers at the end of construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The title label gets fixed text in the constructor. The sub-title label gets only a font
		''' and colour, so any text it shows must be set by other code.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		Public Property HeaderPanelUserInfoLabel As Label
		''' <summary>
		''' The filter panel has two pairs of buttons: Clear/Filter act on the filter, and
		''' Collapse/Expand switch between the expanded and collapsed filter labels. All four are
		''' created with the same height of 29.
		''' </summary>
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		''' <summary>
		''' Starts with no text and is given a bold 8-point font. It is a place for filter
		''' validation messages to be written later.
		''' </summary>
		Public Property Filter_ValidationLabel As Label
		''' <summary>
		''' Nullable, so it can be set to Nothing. Each new instance starts with 5441 unless a
		''' caller changes it.
		''' </summary>
		Public Property AppScreenID As Integer? = 5441
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
		''' <summary>
		''' The only filter input on this screen. It is marked as required, and its paired label's
		''' caption carries the matching asterisk.
		''' </summary>
		Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
		Public Property AssetSerialNoFilterTextBox_Label As Label

		''' <summary>
		''' Every column is a Shared property, so the Grid can be given just the type
		''' (GetType(Grid_Columns)) rather than an instance. The price is that the values are
		''' global: constructing a second Fields reassigns all of them, and an existing Grid built
		''' earlier may still hold the older column objects. The two PostSeparator entries split the
		''' visible columns into three groups: order details, the "Consignment" values, and the
		''' matching "Checked In" values.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property AssetID As GridColumn
			Public Shared Property HasAssetID As GridColumn
			Public Shared Property SalesOrderID As GridColumn
			Public Shared Property SalesOrderLineID As GridColumn
			Public Shared Property AssetSerialNo As GridColumn
			Public Shared Property SalesOrderNo As GridColumn
			Public Shared Property ConsignmentClientName As GridColumn
			Public Shared Property CheckedInDate As GridColumn
			Public Shared Property AssetMatchTypeName As GridColumn
			Public Shared Property AssetStatusName As GridColumn
			''' <summary>
			''' Separator between the order and status columns and the "Consignment" group. Its
			''' numeric suffix is part of the name only and is used nowhere else here.
			''' </summary>
			Public Shared Property PostSeparator121310 As GridColumn
			''' <summary>
			''' These six columns pair one-to-one with the six "Checked In" columns below: type,
			''' model, manufacturer, year, suggested owner versus owner, and service contract. Keep
			''' the two groups in step if one is changed.
			''' </summary>
			Public Shared Property OriginalAssetTypeName As GridColumn
			Public Shared Property OriginalAssetModelName As GridColumn
			Public Shared Property OriginalManufacturerName As GridColumn
			Public Shared Property OriginalManufactureYear As GridColumn
			Public Shared Property SuggestedOwnerClientName As GridColumn
			Public Shared Property OriginalServiceContractFullName As GridColumn
			''' <summary>
			''' Second separator, between the "Consignment" group and the "Checked In" group.
			''' </summary>
			Public Shared Property PostSeparator121325 As GridColumn
			Public Shared Property AssetTypeName As GridColumn
			Public Shared Property AssetModelName As GridColumn
			Public Shared Property ManufacturerName As GridColumn
			Public Shared Property ManufactureYear As GridColumn
			Public Shared Property OwnerClientName As GridColumn
			Public Shared Property ServiceContractFullName As GridColumn
			Public Shared Property GridDropdownButton As GridColumn
		End Structure

		''' <summary>
		''' Creates every control in one pass and stores the columns in the Shared Grid_Columns
		''' properties. Calls that depend on earlier objects come last: the menu items use
		''' Grid_Columns.HasAssetID, the Grid uses the whole Grid_Columns type, and the TabStrip
		''' uses GridTab.
		''' </summary>
		Public Sub New(configuration As Configuration)
			Me._cfg = configuration
			Me.HeaderPanelTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White,
					.Caption = "Consignment Order Lines"
			}
			Me.HeaderPanelSubTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(12, False, False),
					.ForeColor = Color.Yellow
			}
			' The caption is built once, at construction, from WFSV.CurrentUser as display name,
			' then " - ", then role. If those values change later, this label keeps the old text.
			' AutoSize is off, so the TopRight alignment places the text within whatever bounds
			' the layout gives it.
			Me.HeaderPanelUserInfoLabel = New Label() With {
					.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
					.AutoSize = False,
					.Font = StyleHelper.GetFont(8.25, False, False),
					.ForeColor = Color.White,
					.TextAlignment = Drawing.ContentAlignment.TopRight
			}
			Me.FilterPanelExpandedFilterLabel = New Label() With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White
			}
			' Same caption and font as the expanded label, but drawn vertically, so it can sit in
			' the narrow strip left when the panel is collapsed.
			Me.FilterPanelCollapsedFilterLabel = New Label() With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White,
					.TextOrientation = Orientation.Vertical
			}
			Me.FilterPanelCollapseButton = New Button() With {
					.Caption = "<<",
					.Height = 29
			}
			Me.FilterPanelExpandButton = New Button() With {
					.Caption = ">>",
					.Height = 29
			}
			' The ampersand follows the WinForms access-key convention, marking F in Filter and l
			' in Clear as the underlined shortcut letters.
			Me.FilterPanelFilterButton = New Button() With {
					.Caption = "&Filter",
					.Height = 29
			}
			Me.FilterPanelClearButton = New Button() With {
					.Caption = "C&lear",
					.Height = 29
			}
			' The three-argument FromArgb overload takes red, green and blue: here 255, 247 and
			' 91, with full opacity.
			Me.Filter_ValidationLabel = New Label() With {
					.Caption = "",
					.Font = StyleHelper.GetFont(8, True, False),
					.ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)
			}
			' The filter labels, the validation label and the filter box and its label all get
			' AlwaysUnlocked. The grid and the dropdown column get the same value, while every
			' visible data column uses AlwaysLocked.
			Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysUnlocked
			Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysUnlocked
			Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysUnlocked
			Me.GridTab = New Tab() With {
					.Name = "Grid",
					.Caption = "Consignment Order Lines"
			}
			' The same security-group string is passed to every visible data column and to the
			' Grid below. The dropdown column uses "Universal Full Access" instead.
			Me.GridTab.ControlPermissions.SecurityGroup = "Consignment Order List"
			' The Name given here matches the property name, so code that looks controls up by
			' name finds the same object.
			Me.AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {
					.Name = "AssetSerialNoFilterTextBox",
					.IsRequired = True,
					.IsFilter = True,
					.Height = 23
			}
			Me.AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysUnlocked
			Me.AssetSerialNoFilterTextBox_Label = New Label() With {
					.IsFilterLabel = True,
					.ForeColor = Color.White,
					.Caption = "Serial No: *"
			}
			Me.AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysUnlocked
			' The six COLUMN_* columns are all AlwaysHidden text columns. Only COLUMN_ERRORBUTTON
			' differs: it is pinned Left and given 21 in the slot where the other columns pass
			' Nothing or a size-like value.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxPro, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxPro, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxPro, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxPro, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxPro, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxPro, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The identifier columns take their names from the As_DAO field constants rather than
			' literal strings, so they follow any renaming there. They are AlwaysHidden;
			' HasAssetID is a hidden CheckBox column that exists to be passed to the asset menu
			' item further down.
			Grid_Columns.AssetID = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETID, ColumnType.TextBoxAutoInc, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasAssetID = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.HASASSETID, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderID = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SALESORDERID, ColumnType.TextBoxAutoInc, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderLineID = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SALESORDERLINEID, ColumnType.TextBoxAutoInc, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' From here on, the visible columns pass their header text third; vbCrLf splits most
			' headers over two lines, for example "Consignment" above "Order No".
			Grid_Columns.AssetSerialNo = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETSERIALNO, ColumnType.TextBoxPro, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 25, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The two format strings show the number as plain digits with no group separators and
			' at least one digit. For example, 1234 shows as "1234" and 0 shows as "0". The two
			' year columns use the same pair.
			Grid_Columns.SalesOrderNo = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SALESORDERNO, ColumnType.TextBoxAutoInc, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			Grid_Columns.ConsignmentClientName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextBoxPro, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The "dd MMM yyyy" pattern gives a two-digit day, abbreviated month name and
			' four-digit year, using the current culture's month names. This is the only centred
			' column.
			Grid_Columns.CheckedInDate = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.CHECKEDINDATE, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.AssetMatchTypeName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETMATCHTYPENAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 40, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetStatusName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETSTATUSNAME, ColumnType.TextBoxPro, "Asset" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PostSeparator121310 = New GridColumn("PostSeparator121310", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginalAssetTypeName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ORIGINALASSETTYPENAME, ColumnType.TextBoxPro, "Consignment" & vbCrLf & "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 25, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginalAssetModelName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ORIGINALASSETMODELNAME, ColumnType.TextBoxPro, "Consignment" & vbCrLf & "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginalManufacturerName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ORIGINALMANUFACTURERNAME, ColumnType.TextBoxPro, "Consignment" & vbCrLf & "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The year columns are right-aligned, unlike the text columns, so digits line up.
			Grid_Columns.OriginalManufactureYear = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ORIGINALMANUFACTUREYEAR, ColumnType.TextBoxAutoInc, "Consignment" & vbCrLf & "Year of Manufacture", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			Grid_Columns.SuggestedOwnerClientName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.TextBoxPro, "Suggested" & vbCrLf & "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OriginalServiceContractFullName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ORIGINALSERVICECONTRACTFULLNAME, ColumnType.TextBoxPro, "Consignment" & vbCrLf & "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 65, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PostSeparator121325 = New GridColumn("PostSeparator121325", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETTYPENAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 25, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetModelName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.ASSETMODELNAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.MANUFACTURERNAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufactureYear = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.MANUFACTUREYEAR, ColumnType.TextBoxAutoInc, "Checked In" & vbCrLf & "Year of Manufacture", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			Grid_Columns.OwnerClientName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.OWNERCLIENTNAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 50, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ServiceContractFullName = New GridColumn(As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SERVICECONTRACTFULLNAME, ColumnType.TextBoxPro, "Checked In" & vbCrLf & "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysLocked, False, False, False, False, 65, Nothing, Nothing, "Consignment Order List", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Dim itemSalesOrder As New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing)
			Dim itemAsset As New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.HasAssetID)
			' Pinned Right, so it stays visible while the other columns scroll. Its menu holds the
			' two items above, in that order: order details first, asset details second.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButtonPro, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AlwaysUnlocked, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {
				itemSalesOrder,
				itemAsset
			}, Nothing, Nothing, Nothing)
			' Must come after every Grid_Columns assignment, because the Grid receives the type
			' and reads columns from it. The third argument is the same SALESORDERLINEID field
			' constant that backs the hidden SalesOrderLineID column.
			Me.Grid = New Grid("Grid", GetType(Grid_Columns), As_DAO.SalesOrderLine_AssetSerialNoList.Fields.SALESORDERLINEID, PermissionType.AlwaysUnlocked, False, False, False, False, False, False, "Consignment Order List", False, Nothing, Nothing, Nothing, False, False)
			' The second argument, "Grid", matches GridTab.Name, and GridTab is the only tab in
			' the list.
			Me.Tabs = New TabStrip(New List(Of Tab) From {
				Me.GridTab
			}, "Grid")
			' Must follow the TabStrip's creation. This is where the stored configuration is
			' finally used.
			Me.Tabs.UseCustomKeyHandlers(Me._cfg)
		End Sub

		''' <summary>
		''' Declared after the constructor but assigned inside it, so it is set by the time
		''' construction returns.
		''' </summary>
		Public Property Grid As Grid
	End Class

End Namespace
