' Builds every control of the asset model list screen in one constructor: header labels, a filter
' panel with collapse and expand buttons and five filters, and a single tab holding a grid with
' save, cancel and export buttons. The controls are exposed as public properties for other code to
' place and wire, and nothing here handles events or loads data. Grid column definitions are
' written into the shared properties of the nested Grid_Columns structure, then linked to one
' another, then handed to the grid by type, so that order has to be kept. Because those column
' properties are shared, each new instance replaces the columns the previous one created.
Namespace AssetModel.List
''' <summary>
''' Every property has a public setter, so a caller can swap a control after construction; code that
''' already took the old reference keeps the old control.
''' </summary>
Public Class Fields 
	Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Member Variables"
	''' <summary>
	''' Set from the constructor argument and, within this class, read only by the
	''' UseCustomKeyHandlers call that ends construction.
	''' </summary>
	Private ReadOnly _cfg As Configuration
#End Region 'Member Variables

#Region "Public Controls"
	''' <summary>
	''' The title gets a fixed caption, the subtitle is created without one, and the user info label
	''' gets its caption once, at construction.
	''' </summary>
	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

	''' <summary>
	''' The expanded and collapsed labels both read "Filters" and differ only in text orientation;
	''' the validation label starts with an empty caption.
	''' </summary>
	Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

	''' <summary>
	''' The property initializer runs before the constructor body, so every new instance starts at
	''' 4040 until a caller assigns another value; being Integer?, it can also be set to Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 4040

	''' <summary>
	''' Tabs holds only GridTab; the grid buttons and filter controls are created here but are not
	''' added to any container by this class.
	''' </summary>
	Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
	Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
	Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property ExportToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property AssetModelNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
	Public Property AssetModelNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property SmartMeterGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property SmartMeterGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HazardGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property HazardGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
	Public Property IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label


	Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
#End Region 'Public Controls

#Region "Constructor"
	''' <summary>
	''' Each step uses objects made by an earlier one: the RuleColumn links need both columns built,
	''' the grid gets the column definitions only through the Grid_Columns type, the tab strip needs
	''' GridTab, and the key handlers need Tabs, so the statements cannot be reordered freely.
	''' </summary>
	Public Sub New(configuration As Configuration)
		_cfg = configuration
		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Models"}
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
		' The caption is built once from the current user, for example DisplayName "A" and
		' UserRole "B" give "A - B"; a later change of user does not update it. AutoSize is off,
		' so the label keeps its given size and the text sits at its top right.
		HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25!, False, False), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}
		FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
		' Same caption and font as the expanded label, but drawn vertically.
		FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
		' All buttons on this screen are 29 high, while the filter input controls below are 23
		' high.
		FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
		FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
		' In the usual WinForms mnemonic style the ampersand marks the following letter; the
		' letters used on this screen (F, L, C, S, X) are all different, which is why Clear marks
		' L rather than C.
		FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
		FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
		' Color.FromArgb with three arguments takes red, green and blue at full opacity.
		Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
		' Among the header and panel items, only these three labels get a design permission type
		' here; the title, subtitle, user info label and the four panel buttons get none.
		FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay

		' The Name "Grid" is the same string passed as the selected tab when the tab strip is
		' built at the end of the constructor.
		GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Asset Models"}
		' "Data Admin" is set on this tab, the save and export buttons, most captioned grid
		' columns and the grid itself; the cancel button gets no security group.
		GridTab.ControlPermissions.SecurityGroup = "Data Admin"
		' Cancel and Save both have DefaultTabStop off; only Cancel gets a Name.
		GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
		' Save is the only button marked as a data action; export sets the flag to False
		' explicitly.
		GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		GridSaveButton.ControlPermissions.SecurityGroup = "Data Admin"
		ExportToExcelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
		ExportToExcelButton.ControlPermissions.SecurityGroup = "Data Admin"
		' Each of the five filters follows the same pattern: an input control whose Name equals
		' its property name, with IsFilter on, height 23 and DataDisplay permission, then a white
		' label with IsFilterLabel on whose caption ends in a colon.
		AssetModelNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "AssetModelNameFilterTextBox", .IsFilter = True, .Height = 23}
		AssetModelNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		AssetModelNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model Name:"}
		AssetModelNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
		AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
		AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		SmartMeterGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SmartMeterGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
		SmartMeterGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		SmartMeterGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Smart Meter Group:"}
		SmartMeterGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		HazardGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HazardGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
		HazardGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		HazardGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazard Group:"}
		HazardGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		' The check box follows the filter pattern too, including the height of 23.
		IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
		IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
		IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataDisplay
		' The six status columns use literal names rather than DAL field constants, and all are
		' uncaptioned Text columns with Visibility permission and no security group.
		Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' The only column pinned left, and the only status column with a width, 21.
		Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' From here on, column names come from the Common.DAL.Silos.AssetModel.Fields constants.
		' The ID column, the two Has flags and the three Name columns share the status columns'
		' pattern: no caption, Visibility permission and no security group.
		Grid_Columns.AssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' This and HasSmartMeterGroup are uncaptioned checkbox columns that later serve as the
		' RuleColumn of two editable columns.
		Grid_Columns.HasAssetTypeModuleSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.HASASSETTYPEMODULESERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.HasSmartMeterGroup = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.HASSMARTMETERGROUP, RalnoRo.WinForms.Controls.Grids.ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' A DropdownList column takes two trailing arguments naming an ID field and a name field
		' of another silo, AssetType_SimpleList here and SmartMeterGroup and HazardGroup below.
		' Each dropdown ID column is matched by an uncaptioned Name column built from the
		' AssetModel fields.
		Grid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.DropdownList, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataDisplay, False, False, False, True, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
		Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' This column, AssetTypeID and HazardGroupID are the three with DataDisplay permission and
		' True in the fourth Boolean slot. This column and AssetModelText are the only ones
		' passing 50 in the slot after the Booleans.
		Grid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataDisplay, False, False, False, True, 50, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.AssetModelText = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ASSETMODELTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Auto Check In Text", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataEntry, False, False, False, False, 50, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' vbCrLf splits the caption over two lines. This column and IsActive are the only ones
		' passing a Boolean rather than Nothing just before the alignment argument: False here,
		' True for IsActive.
		Grid_Columns.HasModuleSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.HASMODULESERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Checkbox, "Module" & vbCrLf & "Serial No?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataEntry, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, False, System.Drawing.ContentAlignment.MiddleCenter)
		' Unlike the other two dropdown columns, this one uses DataEntry permission and Nothing in
		' the fourth Boolean slot.
		Grid_Columns.SmartMeterGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.SMARTMETERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.DropdownList, "Smart Meter" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataEntry, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPID, Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPNAME)
		Grid_Columns.SmartMeterGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.SMARTMETERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.HazardGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.HAZARDGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.DropdownList, "Hazard Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataDisplay, False, False, False, True, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPID, Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPNAME)
		Grid_Columns.HazardGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.HAZARDGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Visibility, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' Centred checkbox column 60 wide, like HasModuleSerialNo, but with True in the slot
		' before the alignment.
		Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Checkbox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataEntry, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter)
		' "n0" formats a whole number with group separators and no decimals, so 1234 displays as
		' 1,234 under an English culture. The empty arguments before it leave those optional
		' parameters at their defaults. This column uses PermissionType.DataEntry, as do the input
		' columns, while the other captioned columns use DataDisplay.
		Grid_Columns.ManufacturerModelCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetModel.Fields.MANUFACTURERMODELCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, "No of Manufacturers", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataEntry, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
		' Both button columns are pinned right and use literal GRID_ names. This one is 121 wide
		' with True in the first Boolean slot; the delete column is 22 wide with True in the
		' second.
		Grid_Columns.ViewManufacturerModelButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_VIEWMANUFACTURERMODELBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Manufacturers >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataDisplay, True, False, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataDisplay, False, True, False, False, Nothing, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft)
		' These links have to follow the construction of both columns. If they ran earlier, the
		' first instance would link to Nothing and later instances would link to the previous
		' instance's column, because the properties are shared.
		Grid_Columns.HasModuleSerialNo.RuleColumn = Grid_Columns.HasAssetTypeModuleSerialNo
		Grid_Columns.SmartMeterGroupID.RuleColumn = Grid_Columns.HasSmartMeterGroup
		' The grid is given the Grid_Columns type rather than the column objects, so it can reach
		' the definitions only through the shared properties assigned above. The third argument is
		' the same ASSETMODELID field used by the AssetModelID column.
		Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.AssetModel.Fields.ASSETMODELID, RalnoRo.WinForms.Security.PermissionType.DataDisplay, False, False, False, False, True, False, "Data Admin", True, Nothing, Nothing, Nothing, False, False)
		' The list holds only GridTab, and "Grid" matches that tab's Name.
		Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")
		' Must follow the assignment of Tabs; this is the only use of the stored configuration in
		' this class.
		Tabs.UseCustomKeyHandlers(_cfg)
	End Sub 'New
#End Region 'Constructor

#Region "Public Structures"
	''' <summary>
	''' Holds only shared properties, so there is one set of column definitions for the whole
	''' application, and an instance of the structure carries no data. Friend limits access to this
	''' assembly.
	''' </summary>
	Friend Structure Grid_Columns
		Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property HasAssetTypeModuleSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property HasSmartMeterGroup As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetModelText As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property HasModuleSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property SmartMeterGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property SmartMeterGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property HazardGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property HazardGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ManufacturerModelCount As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ViewManufacturerModelButton As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
	End Structure 'Grid_Columns
#End Region 'Public Structures

End Class 'Fields
End Namespace
