' Builds and holds the controls of a screen for choosing stock cages for a stocktake: header
' labels, filter panel buttons, labelled filter inputs, the Save, Cancel, Select All and Refresh
' Data buttons, a grid, and the tab strip around it. All the work happens in the constructor. It
' creates each control and sets its caption, look and permission settings. It then fills the
' shared column definitions in Grid_Columns, builds the Grid from that structure's type, and last
' builds the TabStrip from the single tab. The class handles no events and loads no rows; other
' code reaches the controls through the public properties.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Images
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Groups
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants


Namespace Stocktake_StocktakeStockLocation.List
	''' <summary>
	''' One instance holds one screen's controls. Apart from the controls, the only per-instance
	''' state is the configuration kept in _cfg.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration handed to the constructor. In this class it is read only once, to install
		''' the tab strip's key handlers at the end of the constructor.
		''' </summary>
		Dim _cfg As Configuration

#Region "Header"

		''' <summary>
		''' The title gets a fixed caption in the constructor. The subtitle is created with a font
		''' and a colour but no caption, so any text it shows has to be set elsewhere.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		''' <summary>
		''' Shows the signed-in user's display name and role, read once at construction. A later
		''' change of user or role is not reflected until a new Fields is built.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "FilterControls"

		''' <summary>
		''' These buttons get captions but no Name in the constructor, so they are told apart only
		''' by the property that holds them.
		''' </summary>
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button

		''' <summary>
		''' Two labels carry the same "Filters" caption and font. The collapsed one differs only in
		''' being drawn with vertical text orientation.
		''' </summary>
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label

		''' <summary>
		''' In this class the captions "&lt;&lt;" and "&gt;&gt;" are the only difference between
		''' these two buttons.
		''' </summary>
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button

		''' <summary>
		''' Label for filter validation messages. It is created with no text, and it is the one
		''' control whose font comes from the two-argument form of GetFont.
		''' </summary>
		Public Property Filter_ValidationLabel As Label

#End Region

#Region "TabPages"

		''' <summary>
		''' The property initializer fixes the screen identifier before the constructor body runs,
		''' and nothing in this class changes it afterwards.
		''' </summary>
		Public Property AppScreenID As Integer? = 4802
		''' <summary>
		''' Both are filled by the constructor: GridTab early and Tabs as the very last step, so
		''' Tabs is Nothing until construction has finished.
		''' </summary>
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab

#End Region

#Region "Grid_1"
		''' <summary>
		''' Save is marked as a data action and placed in the "Stocktake Add" security group. Cancel
		''' is neither.
		''' </summary>
		Public Property GridSaveButton As Button
		Public Property GridCancelButton As Button
		''' <summary>
		''' Select All and Refresh Data are both data actions and share the "Stocktake Add" group
		''' with Save, the grid tab, the Grid and most visible columns.
		''' </summary>
		Public Property SelectAllButton As Button

		Public Property RefreshStockLocation_StockCageMixedAssetButton As Button

		''' <summary>
		''' Filter inputs come in pairs: an input whose Name equals its property name, and a label
		''' whose caption ends in a colon. Only the Location combo box is created with IsRequired
		''' set, and its label alone carries a trailing asterisk to match.
		''' </summary>
		Public Property LocationIDFilterComboBox As ComboBox
		Public Property LocationIDFilterComboBox_Label As Label
		Public Property StockLocationStockLocationIDFilterComboBox As ComboBox
		Public Property StockLocationStockLocationIDFilterComboBox_Label As Label
		Public Property StocktakeIDFilterComboBox As ComboBox
		Public Property StocktakeIDFilterComboBox_Label As Label
		''' <summary>
		''' Handling unit and stock cage reference are free-text filters, while the ID-based filters
		''' are combo boxes.
		''' </summary>
		Public Property HandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox
		Public Property HandlingUnitStockLocationNameFilterTextBox_Label As Label
		Public Property StockLocationNameFilterTextBox As NonMaskedTextBox
		Public Property StockLocationNameFilterTextBox_Label As Label
		Public Property FilterConsignmentClientIDFilterComboBox As ComboBox
		Public Property FilterConsignmentClientIDFilterComboBox_Label As Label

		''' <summary>
		''' The consignment order filter is a text box, a separate nullable FilterSalesOrderID, and
		''' a "&gt;&gt;" button. Nothing in this class links the box's text to that ID, so whichever
		''' code sets one has to handle the other itself.
		''' </summary>
		Public Property FilterSalesOrderIDFilterSelector As NonMaskedTextBox
		Public Property FilterSalesOrderID As Integer?
		Public Property FilterSalesOrderIDFilterSelector_Button As Button
		Public Property FilterSalesOrderIDFilterSelector_Label As Label
		Public Property FilterDispatchOrderIDFilterComboBox As ComboBox
		Public Property FilterDispatchOrderIDFilterComboBox_Label As Label
		Public Property FilterServiceContractIDFilterComboBox As ComboBox
		Public Property FilterServiceContractIDFilterComboBox_Label As Label
		Public Property FilterAssetSerialNoFilterTextBox As NonMaskedTextBox
		Public Property FilterAssetSerialNoFilterTextBox_Label As Label
		''' <summary>
		''' Each "mixed" filter checkbox has a CheckBox grid column on the same subject defined
		''' further down. IsNotInternal instead pairs with the hidden IsNotInternal column, not the
		''' visible IsInternal one.
		''' </summary>
		Public Property HasMixedAssetFilterCheckBox As CheckBox
		Public Property HasMixedAssetFilterCheckBox_Label As Label
		Public Property HasMixedOwnerClientFilterCheckBox As CheckBox
		Public Property HasMixedOwnerClientFilterCheckBox_Label As Label
		Public Property HasMixedConsignmentClientFilterCheckBox As CheckBox
		Public Property HasMixedConsignmentClientFilterCheckBox_Label As Label
		Public Property HasMixedServiceContractFilterCheckBox As CheckBox
		Public Property HasMixedServiceContractFilterCheckBox_Label As Label
		Public Property HasMixedAssetTypeFilterCheckBox As CheckBox
		Public Property HasMixedAssetTypeFilterCheckBox_Label As Label
		Public Property HasMixedAssetModelFilterCheckBox As CheckBox
		Public Property HasMixedAssetModelFilterCheckBox_Label As Label
		Public Property HasMixedAssetStatusFilterCheckBox As CheckBox
		Public Property HasMixedAssetStatusFilterCheckBox_Label As Label
		Public Property HasMixedFailureCategoryFilterCheckBox As CheckBox
		Public Property HasMixedFailureCategoryFilterCheckBox_Label As Label
		Public Property HasMixedForeignAssetFilterCheckBox As CheckBox
		Public Property HasMixedForeignAssetFilterCheckBox_Label As Label
		Public Property HasMixedRepatriationFilterCheckBox As CheckBox
		Public Property HasMixedRepatriationFilterCheckBox_Label As Label
		Public Property IsNotInternalFilterCheckBox As CheckBox
		Public Property IsNotInternalFilterCheckBox_Label As Label
		''' <summary>
		''' Integer? already defaults to Nothing, so these initializers only make that explicit. The
		''' constructor never sets these values, so they stay Nothing until other code assigns them.
		''' </summary>
		Public Property LocationID As Integer? = Nothing
		Public Property StocktakeID As Integer? = Nothing


		''' <summary>
		''' Built near the end of the constructor from the Grid_Columns type, once all shared column
		''' definitions are in place.
		''' </summary>
		Public Property Grid As Grid

#End Region

		''' <summary>
		''' Order matters in a few places. The shared Grid_Columns properties must be filled before
		''' the Grid is created, because the Grid is given only the structure's type. GridTab must
		''' exist before the TabStrip, and the TabStrip before UseCustomKeyHandlers. The per-control
		''' blocks above the columns do not depend on each other.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration
			' The title caption is the same string as the grid tab caption set further down, so
			' the two read alike only while both literals are changed together.
			HeaderPanelTitleLabel = New Label With {.Font = Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Select Stock Cages"}
			HeaderPanelSubTitleLabel = New Label With {.Font = Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption is display name, " - ", then role, joined with +, which concatenates two
			' strings. AutoSize is off and alignment is TopRight, so the text hugs the top-right
			' corner of whatever size the layout gives the label.
			HeaderPanelUserInfoLabel = New Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName + " - " + Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
			' Same caption, font and colour as the expanded label; the only change is the vertical
			' text orientation.
			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' Every filter panel button and grid button is given a height of 29. Changing one
			' without the others leaves buttons of mixed heights.
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			' The ampersand marks the access-key letter, following the WinForms caption
			' convention. The letters used across this screen's buttons (F, L, C, S, A, D) are all
			' distinct, so a new caption should pick an unused letter.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' The colour is an explicit RGB value rather than a named colour like the subtitle's
			' Color.Yellow.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Caption-only labels get the Read design permission, as the filter labels below do.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' The tab is named "Grid", the same literal passed to the TabStrip constructor at the
			' end; keep the two equal when renaming either.
			GridTab = New Tab With {.Name = "Grid", .Caption = "Select Stock Cages"}
			' Putting the tab in "Stocktake Add" ties it to the same security group as Save,
			' Select All, Refresh Data and the Grid itself.
			GridTab.ControlPermissions.SecurityGroup = "Stocktake Add"

			' Cancel gets an explicit Name and DefaultTabStop False. Save is also kept out of the
			' default tab order, but it has no Name.
			GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

			GridSaveButton.ControlPermissions.SecurityGroup = "Stocktake Add"

			' IsDataAction is set in a separate statement here rather than in the initializer;
			' both forms leave the property with the same value.
			SelectAllButton = New Button With {.Caption = "Select &All", .Name = "SelectAll", .Height = 29}
			SelectAllButton.IsDataAction = True

			SelectAllButton.ControlPermissions.SecurityGroup = "Stocktake Add"

			RefreshStockLocation_StockCageMixedAssetButton = New Button With {.Caption = "Refresh &Data", .Name = "RefreshStockLocation_StockCageMixedAsset", .Height = 29}
			RefreshStockLocation_StockCageMixedAssetButton.IsDataAction = True

			RefreshStockLocation_StockCageMixedAssetButton.ControlPermissions.SecurityGroup = "Stocktake Add"

			' Location is the one required filter. It keeps the Read design permission, while the
			' Stocktake and consignment order filters take Update.
			LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}

			LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' Each label is created after its input and given the same design permission as the
			' input it captions; e.g. Stocktake pairs Update with Update, and Location pairs Read
			' with Read.
			LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location: *"}

			LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			StockLocationStockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}

			StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			StockLocationStockLocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Location:"}

			StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' Like the consignment order text box and its label, the Stocktake combo box and its
			' label take Update as their design permission. Every other filter input and label
			' takes Read.
			StocktakeIDFilterComboBox = New ComboBox With {.Name = "StocktakeIDFilterComboBox", .IsFilter = True, .Height = 23}

			StocktakeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Update

			StocktakeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stocktake:"}

			StocktakeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Update

			HandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}

			HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' Only in the CA application instance does the handling unit filter also receive an
			' Update app-instance permission. In other instances that setting is left untouched.
			' The failure category and foreign asset checkboxes follow the same check below.
			If APSV.AppInstance = Enums.DBAppInstance.CA Then
				HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Update
			End If


			HandlingUnitStockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}

			HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			StockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}

			StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			StockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref:"}

			StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "FilterConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}

			FilterConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}

			FilterConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterSalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "FilterSalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}

			FilterSalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.Update

			FilterSalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}

			FilterSalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Update

			' This ">>" button is given no Name, no Height and no permission settings, unlike the
			' text box and label it belongs with.
			FilterSalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

			FilterDispatchOrderIDFilterComboBox = New ComboBox With {.Name = "FilterDispatchOrderIDFilterComboBox", .IsFilter = True, .Height = 23}

			FilterDispatchOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterDispatchOrderIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Order:"}

			FilterDispatchOrderIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterServiceContractIDFilterComboBox = New ComboBox With {.Name = "FilterServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}

			FilterServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterServiceContractIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}

			FilterServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterAssetSerialNoFilterTextBox = New NonMaskedTextBox With {.Name = "FilterAssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}

			FilterAssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			FilterAssetSerialNoFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}

			FilterAssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' Each filter checkbox is created with IsFilter and the height of 23 shared by every
			' filter input, then given Read design permission. Its label gets Read too.
			HasMixedAssetFilterCheckBox = New CheckBox With {.Name = "HasMixedAssetFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedAssetFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed (Any)?:"}

			HasMixedAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedOwnerClientFilterCheckBox = New CheckBox With {.Name = "HasMixedOwnerClientFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedOwnerClientFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedOwnerClientFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Owners?:"}

			HasMixedOwnerClientFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedConsignmentClientFilterCheckBox = New CheckBox With {.Name = "HasMixedConsignmentClientFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedConsignmentClientFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedConsignmentClientFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Consignment Clients?:"}

			HasMixedConsignmentClientFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedServiceContractFilterCheckBox = New CheckBox With {.Name = "HasMixedServiceContractFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedServiceContractFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedServiceContractFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Service Contracts?:"}

			HasMixedServiceContractFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetTypeFilterCheckBox = New CheckBox With {.Name = "HasMixedAssetTypeFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedAssetTypeFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetTypeFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Asset Types?:"}

			HasMixedAssetTypeFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetModelFilterCheckBox = New CheckBox With {.Name = "HasMixedAssetModelFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedAssetModelFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetModelFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Models?:"}

			HasMixedAssetModelFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetStatusFilterCheckBox = New CheckBox With {.Name = "HasMixedAssetStatusFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedAssetStatusFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedAssetStatusFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Asset Status?:"}

			HasMixedAssetStatusFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedFailureCategoryFilterCheckBox = New CheckBox With {.Name = "HasMixedFailureCategoryFilterCheckBox", .IsFilter = True, .Height = 23}

			' This filter sits in the "Failure Categories" security group instead of "Stocktake
			' Add", and its label is not placed in that group. The foreign asset checkbox below
			' repeats the pattern with "Foreign Asset Handling".
			HasMixedFailureCategoryFilterCheckBox.ControlPermissions.SecurityGroup = "Failure Categories"
			HasMixedFailureCategoryFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			If APSV.AppInstance = Enums.DBAppInstance.CA Then
				HasMixedFailureCategoryFilterCheckBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Update
			End If


			HasMixedFailureCategoryFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Failure Categories?:"}

			HasMixedFailureCategoryFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedForeignAssetFilterCheckBox = New CheckBox With {.Name = "HasMixedForeignAssetFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedForeignAssetFilterCheckBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
			HasMixedForeignAssetFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			If APSV.AppInstance = Enums.DBAppInstance.CA Then
				HasMixedForeignAssetFilterCheckBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Update
			End If


			HasMixedForeignAssetFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Foreign and Non-Foreign?:"}

			HasMixedForeignAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' The repatriation checkbox has no security group and no CA-specific setting, unlike
			' the two checkboxes before it.
			HasMixedRepatriationFilterCheckBox = New CheckBox With {.Name = "HasMixedRepatriationFilterCheckBox", .IsFilter = True, .Height = 23}

			HasMixedRepatriationFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			HasMixedRepatriationFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Mixed Repat and Non-Repat?:"}

			HasMixedRepatriationFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			IsNotInternalFilterCheckBox = New CheckBox With {.Name = "IsNotInternalFilterCheckBox", .IsFilter = True, .Height = 23}

			IsNotInternalFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			IsNotInternalFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Not Internal?:"}

			IsNotInternalFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

			' Six bookkeeping columns are defined first. They are named by literal strings rather
			' than data fields and carry Hidden permission, so they belong to the column set
			' without being shown. The error button column differs from the other five by being
			' pinned left and having a value in the fourth argument.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' These column names come from the StockLocation_StockCageMixedAssetList.Fields
			' constants, so each grid column's name equals a field name of that list. All filter
			' and key columns here are Hidden.
			Grid_Columns.FilterAssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.FILTERASSETSERIALNO, ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.FILTERCONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterDispatchOrderID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.FILTERDISPATCHORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterSalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.FILTERSALESORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterServiceContractID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.FILTERSERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This hidden CheckBox column is the counterpart of the IsNotInternal filter. The
			' visible checkbox column further down is IsInternal.
			Grid_Columns.IsNotInternal = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.ISNOTINTERNAL, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' StockCageStockLocationID is the same field passed to the Grid constructor as its
			' third argument.
			Grid_Columns.StockCageStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.StockLocationStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKTAKEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The three name columns are pinned left, with Update permission, the "Stocktake Add"
			' group and 75 in the eleventh argument. A vbCrLf inside a caption puts a line break
			' in the header, e.g. "Stock Cage" above "Ref".
			Grid_Columns.StockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextBox, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Update, False, False, False, False, 75, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.StockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKLOCATIONNAME, ColumnType.TextBox, "Stock Cage" & vbCrLf & "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Update, False, False, False, False, 75, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HandlingUnitStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextBox, "Handling" & vbCrLf & "Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Update, False, False, False, False, 75, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Separator columns are named by literal strings. PostSeparator is pinned left with
			' the name columns, and PreSeparator further down is pinned right with the selection
			' and details columns.
			Grid_Columns.PostSeparator124297 = New GridColumn("PostSeparator124297", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Count columns are Numeric, right-aligned and use "n0" in both format arguments. "n0"
			' is the .NET number format with group separators and no decimals, so 1234 shows as
			' 1,234 where the culture's separator is a comma.
			Grid_Columns.LayerCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.LAYERCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Layers", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' AssetCount is the only column with a summary: a Sum formatted with "n0". Rows
			' holding 12 and 1305 assets therefore total 1,317. LayerCount has no summary.
			Grid_Columns.AssetCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.ASSETCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' IsInternal and every HasMixed column are centred CheckBox columns with Update
			' permission and the "Stocktake Add" group.
			Grid_Columns.IsInternal = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.ISINTERNAL, ColumnType.CheckBox, "Internal?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedAsset = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDASSET, ColumnType.CheckBox, "Mixed" & vbCrLf & "(Any)?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedOwnerClient = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDOWNERCLIENT, ColumnType.CheckBox, "Mixed" & vbCrLf & "Owners?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedConsignmentClient = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDCONSIGNMENTCLIENT, ColumnType.CheckBox, "Mixed" & vbCrLf & "Consignment Clients?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedServiceContract = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDSERVICECONTRACT, ColumnType.CheckBox, "Mixed" & vbCrLf & "Service Contracts?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedAssetType = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDASSETTYPE, ColumnType.CheckBox, "Mixed" & vbCrLf & "Asset Types?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedAssetModel = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDASSETMODEL, ColumnType.CheckBox, "Mixed" & vbCrLf & "Models/Group?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedAssetStatus = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDASSETSTATUS, ColumnType.CheckBox, "Mixed" & vbCrLf & "Asset Status?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedFailureCategory = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDFAILURECATEGORY, ColumnType.CheckBox, "Mixed" & vbCrLf & "Failure Category?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedForeignAsset = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDFOREIGNASSET, ColumnType.CheckBox, "Mixed" & vbCrLf & "Foreign & Non-Foreign Assets?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasMixedRepatriation = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.HASMIXEDREPATRIATION, ColumnType.CheckBox, "Mixed" & vbCrLf & "Repat & Non-Repat Assets?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PreSeparator116023 = New GridColumn("PreSeparator116023", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Update, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The selection column is the only data column given Read rather than Update. Being
			' pinned right with the details button, it stays in place while the unpinned middle
			' columns scroll horizontally.
			Grid_Columns.IsSelected = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.ISSELECTED, ColumnType.CheckBox, "Select for" & vbCrLf & "Stocktake?", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake Add", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This button column has a literal name, Read permission, the "Stock Cages" group
			' instead of "Stocktake Add", and True as its seventh argument, where every other
			' column passes False.
			Grid_Columns.EditStockLocation_StockCageButton = New GridColumn("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", ColumnType.Button, "Stock Cage Details >>", 154, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The Grid receives the Grid_Columns type, not column objects, so it can reach the
			' columns only through the shared properties filled just above. Creating it before
			' those assignments would find them still Nothing on first construction.
			Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKCAGESTOCKLOCATIONID, Security.PermissionType.Read, False, False, False, False, False, False, "Stocktake Add", False, Nothing, Nothing, Nothing, False, False)

			' Built from a one-item list holding GridTab plus the "Grid" name.
			' UseCustomKeyHandlers is then called on the new strip with the stored configuration,
			' so it can only run after this line.
			Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

#Region "Grid Column Settings"

		''' <summary>
		''' Holds only Shared column properties, so all Fields instances see a single set of
		''' columns, and each constructor run replaces the objects an earlier instance assigned.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			''' <summary>
			''' There is one Shared property per column assigned in the constructor. A property
			''' added here but not assigned there stays Nothing.
			''' </summary>
			Public Shared Property FilterAssetSerialNo As GridColumn
			Public Shared Property FilterConsignmentClientID As GridColumn
			Public Shared Property FilterDispatchOrderID As GridColumn
			Public Shared Property FilterSalesOrderID As GridColumn
			Public Shared Property FilterServiceContractID As GridColumn
			Public Shared Property IsNotInternal As GridColumn
			Public Shared Property LocationID As GridColumn
			Public Shared Property StockCageStockLocationID As GridColumn
			Public Shared Property StockLocationStockLocationID As GridColumn
			Public Shared Property StocktakeID As GridColumn
			Public Shared Property StockLocationStockLocationName As GridColumn
			Public Shared Property StockLocationName As GridColumn
			Public Shared Property HandlingUnitStockLocationName As GridColumn
			Public Shared Property PostSeparator124297 As GridColumn
			Public Shared Property LayerCount As GridColumn
			Public Shared Property AssetCount As GridColumn
			Public Shared Property IsInternal As GridColumn
			Public Shared Property HasMixedAsset As GridColumn
			Public Shared Property HasMixedOwnerClient As GridColumn
			Public Shared Property HasMixedConsignmentClient As GridColumn
			Public Shared Property HasMixedServiceContract As GridColumn
			Public Shared Property HasMixedAssetType As GridColumn
			Public Shared Property HasMixedAssetModel As GridColumn
			Public Shared Property HasMixedAssetStatus As GridColumn
			Public Shared Property HasMixedFailureCategory As GridColumn
			Public Shared Property HasMixedForeignAsset As GridColumn
			Public Shared Property HasMixedRepatriation As GridColumn
			Public Shared Property PreSeparator116023 As GridColumn
			Public Shared Property IsSelected As GridColumn
			Public Shared Property EditStockLocation_StockCageButton As GridColumn
		End Structure

#End Region

	End Class

End Namespace
