' Builds, in one constructor, every control that the Asset Owner Summary list screen exposes
' through IFields: header labels, a collapsible filter panel with four filter combo boxes, two
' import buttons, one grid tab and the grid itself. The grid's columns are created first and
' stored in the shared properties of Grid_Columns. Only after that is the Grid constructed from
' that type, so the column objects must already exist when that call runs. The tab strip is built
' last around the single grid tab and given the constructor's configuration for its key handling.
' Access is set per control, through a design permission type on the filter controls or a security
' group on the tab, the visible columns, the grid and the import buttons.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Silos = GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace ClientAsset_Summary.List
	'''<summary>
	'''Declare Fields
	'''</summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept from the constructor; in this class it is read only when the tab strip's key
		''' handlers are wired up.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Every control is created and configured here, so the instance is fully populated when
		''' construction returns. The order at the end matters: all Grid_Columns entries are
		''' assigned before New Grid, and the TabStrip is created after GridTab so it can wrap it.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Asset Owner Summary"
			}
			' The subtitle label gets a font and a colour but no caption, so it shows nothing
			' until some other code sets one.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12),
				.ForeColor = System.Drawing.Color.Yellow
			}
			' The caption is interpolated once, here, as "DisplayName - UserRole" from the current
			' user, so it reflects that user at construction time and is not recomputed later.
			' AutoSize is off, so the label keeps the size its layout gives it and the text sits
			' in its top-right corner.
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}


			' The expanded and collapsed filter labels share caption, font and colour. Only the
			' collapsed one is vertical, which suits the narrow strip shown when the panel is
			' folded. They pair with the << and >> buttons below.
			FilterPanelExpandedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White
			}

			FilterPanelCollapsedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = Orientation.Vertical
			}

			FilterPanelCollapseButton = New Button With {
				.Caption = "<<",
				.Height = 29
			}
			FilterPanelExpandButton = New Button With {
				.Caption = ">>",
				.Height = 29
			}
			' An ampersand in a caption marks the next letter as the access key, as in WinForms.
			' Filter and Clear use F and L, and the two import buttons use A and P, so keep these
			' letters distinct when adding buttons.
			FilterPanelFilterButton = New Button With {
				.Caption = "&Filter",
				.Height = 29
			}
			FilterPanelClearButton = New Button With {
				.Caption = "C&lear",
				.Height = 29
			}
			' Starts with no text. Its yellow colour (255, 247, 91) sets it apart from the white
			' filter labels.
			Filter_ValidationLabel = New Label With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
			}

			' Only the filter labels, and further down the filter combo boxes and their labels,
			' receive a DesignPermissionType. The filter panel buttons and header labels keep
			' whatever default the controls carry.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.EditAccess

			' The Name "Grid" is the same string passed to the TabStrip constructor below, so
			' change both together to keep them matching.
			GridTab = New Tab With {
				.Name = "Grid",
				.Caption = "Asset Owner Summary"
			}
			GridTab.ControlPermissions.SecurityGroup = "Asset Library"

			' Both import buttons are flagged IsDataAction = False and are given the same security
			' group, so that one group governs both.
			EditExcelImport_ClientAssetImport_TorviNoButton = New Button With {
				.Caption = "Import &Asset Owner Library File",
				.Name = "EditExcelImport_ClientAssetImport_TorviNo",
				.Height = 29,
				.IsDataAction = False
			}
			EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"

			EditClientAssetImport_TorviNoButton = New Button With {
				.Caption = "&Pending Asset Owner Library Import >>",
				.Name = "EditClientAssetImport_TorviNo",
				.Height = 29,
				.IsDataAction = False
			}
			EditClientAssetImport_TorviNoButton.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"
			' Each of the four filters follows the same pattern. It has a combo box named after
			' itself and marked IsFilter, plus a label marked IsFilterLabel, and both get
			' EditAccess. Adding a filter means repeating these steps and declaring the two
			' matching properties below.
			ClientIDFilterComboBox = New ComboBox With {
				.Name = "ClientIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			ClientIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Client:"
			}
			ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			AssetTypeIDFilterComboBox = New ComboBox With {
				.Name = "AssetTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			AssetTypeIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Asset Type:"
			}
			AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			AssetModelIDFilterComboBox = New ComboBox With {
				.Name = "AssetModelIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			AssetModelIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Model:"
			}
			AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			ManufacturerIDFilterComboBox = New ComboBox With {
				.Name = "ManufacturerIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			ManufacturerIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Manufacturer:"
			}
			ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.EditAccess
			' The six COLUMN_ bookkeeping columns are named by literal strings rather than Silos
			' field names, and all are Hidden String columns. COLUMN_ERRORBUTTON is the only one
			' given a fourth argument (21) and the only column pinned Left.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing,
														 PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
														 Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
														 System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing,
															PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
															Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
															System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing,
														   PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
														   Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
														   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing,
														   PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
														   Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
														   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21,
															 PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing,
															 Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
															 System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing,
														   PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
														   Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
														   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The four ID columns take their names from Silos.ClientAsset_SummaryList.Fields and
			' are Integer but Hidden. ClientID uses the same field name that is passed to the Grid
			' constructor below.
			Grid_Columns.AssetModelID = New GridColumn(Silos.ClientAsset_SummaryList.Fields.ASSETMODELID, ColumnType.Integer, Nothing, Nothing,
													   PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
													   Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
													   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeID = New GridColumn(Silos.ClientAsset_SummaryList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing,
													  PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
													  Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
													  System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(Silos.ClientAsset_SummaryList.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing,
												   PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
												   Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
												   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerID = New GridColumn(Silos.ClientAsset_SummaryList.Fields.MANUFACTURERID, ColumnType.Integer, Nothing, Nothing,
														 PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing,
														 Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
														 System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Visible columns use ReadAccess, a caption as the third argument and the Asset
			' Library security group. The eleventh argument is 50 for the client, model and
			' manufacturer names and 25 for the asset type name.
			Grid_Columns.ClientName = New GridColumn(Silos.ClientAsset_SummaryList.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing,
											   PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, 50,
											   Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing,
											   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeName = New GridColumn(Silos.ClientAsset_SummaryList.Fields.ASSETTYPENAME, ColumnType.String, "Asset Type", Nothing,
												PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, 25,
												Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing,
												System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetModelName = New GridColumn(Silos.ClientAsset_SummaryList.Fields.ASSETMODELNAME, ColumnType.String, "Model", Nothing,
											   PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, 50,
											   Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing,
											   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerName = New GridColumn(Silos.ClientAsset_SummaryList.Fields.MANUFACTURERNAME, ColumnType.String, "Manufacturer", Nothing,
												PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, 50,
												Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing,
												System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A Separator-typed column with no caption and a fourth argument of 5. Its name is a
			' plain literal rather than a Silos field, and it is declared between the name columns
			' and the count column.
			Grid_Columns.PreSeparator124890 = New GridColumn("PreSeparator124890", ColumnType.Separator, Nothing, 5,
															PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, Nothing,
															Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
															System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The caption contains CrLf, so the header reads "No of" and "Assets" on two lines.
			' This is the only column with ColumnSummaryType.Sum, the "n0" formats and right
			' alignment. For example, counts of 1200 and 35 sum to 1235, shown as 1,235 in an
			' en-US culture, with grouping and no decimals.
			Grid_Columns.ClientAssetCount = New GridColumn(Silos.ClientAsset_SummaryList.Fields.CLIENTASSETCOUNT, ColumnType.Integer, "No of" & ControlChars.CrLf & "Assets", 60,
												PinnedColumnPosition.None, PermissionType.ReadAccess, False, False, False, False, Nothing,
												Nothing, Nothing, "Asset Library", ColumnSummaryType.Sum, "n0", False, Nothing,
												System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			' Grid receives only the type Grid_Columns, so it can reach the columns solely through
			' the shared properties assigned above. If it were built before those assignments,
			' they would still be Nothing at that point. It uses the same Asset Library group as
			' the tab and the visible columns.
			Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ClientAsset_SummaryList.Fields.CLIENTID, PermissionType.EditAccess,
							False, False, False, False, False, False, "Asset Library", False, Nothing, Nothing, Nothing, False, False)

			' Wraps the single GridTab, and the "Grid" argument equals GridTab.Name.
			' UseCustomKeyHandlers runs only once the strip exists and is the one place this class
			' uses _cfg.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub
		''' <summary>
		''' The properties are Shared, so they belong to the structure type rather than to any
		''' Fields instance. Constructing a second Fields replaces all sixteen columns for every
		''' user of the first.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property AssetModelID As GridColumn
			Public Shared Property AssetTypeID As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property ManufacturerID As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property AssetTypeName As GridColumn
			Public Shared Property AssetModelName As GridColumn
			Public Shared Property ManufacturerName As GridColumn
			Public Shared Property PreSeparator124890 As GridColumn
			Public Shared Property ClientAssetCount As GridColumn
		End Structure
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		Public Property HeaderPanelUserInfoLabel As Label
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		Public Property Filter_ValidationLabel As Label
		''' <summary>
		''' Nullable, but every instance starts with the same fixed value, and nothing in this class
		''' changes it.
		''' </summary>
		Public Property AppScreenID As Integer? = 5586
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
		Public Property EditExcelImport_ClientAssetImport_TorviNoButton As Button
		Public Property EditClientAssetImport_TorviNoButton As Button
		Public Property ClientIDFilterComboBox As ComboBox
		Public Property ClientIDFilterComboBox_Label As Label
		Public Property AssetTypeIDFilterComboBox As ComboBox
		Public Property AssetTypeIDFilterComboBox_Label As Label
		Public Property AssetModelIDFilterComboBox As ComboBox
		Public Property AssetModelIDFilterComboBox_Label As Label
		Public Property ManufacturerIDFilterComboBox As ComboBox
		Public Property ManufacturerIDFilterComboBox_Label As Label
		''' <summary>
		''' All three start as Nothing rather than False, so code reading them must treat Nothing as
		''' its own state. No code here keeps HasClientAssetImport_TorviNo and
		''' HasNoClientAssetImport_TorviNo opposite to each other.
		''' </summary>
		Public Property HasClientAssetImport_TorviNo As Boolean? = Nothing
		Public Property HasNoClientAssetImport_TorviNo As Boolean? = Nothing
		Public Property IsTorviNo As Boolean? = Nothing
		''' <summary>
		''' Assigned once in the constructor, after every Grid_Columns entry is in place.
		''' </summary>
		Public Property Grid As Grid
	End Class


End Namespace
