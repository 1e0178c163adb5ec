Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Models
Namespace AssetServiceItem_CodeAndFailure.List
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)

            Me.AppScreenID = 5363

            _cfg = configuration

            'Header Panel Controls:
            Me.HeaderPanelTitleLabel = New Label
            Me.HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)
            Me.HeaderPanelTitleLabel.ForeColor = Color.White
            Me.HeaderPanelTitleLabel.Caption = "Asset Codes & Failures"

            Me.HeaderPanelSubTitleLabel = New Label
            Me.HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12)
            Me.HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

            Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            Me.FilterPanelExpandedFilterLabel = New Label
            Me.FilterPanelExpandedFilterLabel.Caption = "Filters"
            Me.FilterPanelExpandedFilterLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)
            Me.FilterPanelExpandedFilterLabel.ForeColor = Color.White

            Me.FilterPanelCollapsedFilterLabel = New Label
            Me.FilterPanelCollapsedFilterLabel.Caption = "Filters"
            Me.FilterPanelCollapsedFilterLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14)
            Me.FilterPanelCollapsedFilterLabel.ForeColor = Color.White
            Me.FilterPanelCollapsedFilterLabel.TextOrientation = Orientation.Vertical

            Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<"}
            Me.FilterPanelExpandButton = New Button() With {.Caption = ">>"}

            Me.FilterPanelCollapseButton.Height = 29
            Me.FilterPanelExpandButton.Height = 29


            Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter"}
            Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear"}

            Me.FilterPanelFilterButton.Height = 29
            Me.FilterPanelClearButton.Height = 29


            'Label for showing Filter Validation Messages

            Me.Filter_ValidationLabel = New Label
            Me.Filter_ValidationLabel.Caption = ""
            Me.Filter_ValidationLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True)
            Me.Filter_ValidationLabel.ForeColor = Color.FromArgb(255, 247, 91)


            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.HideForAll


            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Asset Codes & Failures"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Asset Code and Failures"

            Me.ExportAssetServiceItem_CodeAndFailureButton = New Button() With {.Caption = "E&xport Data to CSV", .Name = "ExportAssetServiceItem_CodeAndFailure"}

            Me.ExportAssetServiceItem_CodeAndFailureButton.Height = 29
            Me.ExportAssetServiceItem_CodeAndFailureButton.IsDataAction = False

            Me.ExportAssetServiceItem_CodeAndFailureButton.ControlPermissions.SecurityGroup = "Asset Code and Failures"

            'Filter Field Level Components
            Me.ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox"}
            Me.ConsignmentClientIDFilterComboBox.IsRequired = True
            Me.ConsignmentClientIDFilterComboBox.IsFilter = True
            Me.ConsignmentClientIDFilterComboBox.Height = 23
            Me.ConsignmentClientIDFilterComboBox_Label = New Label
            Me.ConsignmentClientIDFilterComboBox_Label.IsFilterLabel = True
            Me.ConsignmentClientIDFilterComboBox_Label.ForeColor = Color.White
            Me.ConsignmentClientIDFilterComboBox_Label.Caption = "Consignment Client: *"


            Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ProcessedFromDateFilterDatePicker = New DatePicker() With {.Name = "ProcessedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy"}
            Me.ProcessedFromDateFilterDatePicker.IsRequired = True
            Me.ProcessedFromDateFilterDatePicker.MinValue = "01/01/1900"
            Me.ProcessedFromDateFilterDatePicker.MaxValue = "01/01/2050"
            Me.ProcessedFromDateFilterDatePicker.IsFilter = True
            Me.ProcessedFromDateFilterDatePicker.Height = 23
            Me.ProcessedFromDateFilterDatePicker_Label = New Label
            Me.ProcessedFromDateFilterDatePicker_Label.IsFilterLabel = True
            Me.ProcessedFromDateFilterDatePicker_Label.ForeColor = Color.White
            Me.ProcessedFromDateFilterDatePicker_Label.Caption = "Processed From: *"


            Me.ProcessedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ProcessedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ProcessedToDateFilterDatePicker = New DatePicker() With {.Name = "ProcessedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy"}
            Me.ProcessedToDateFilterDatePicker.IsRequired = True
            Me.ProcessedToDateFilterDatePicker.MinValue = "01/01/1900"
            Me.ProcessedToDateFilterDatePicker.MaxValue = "01/01/2050"
            Me.ProcessedToDateFilterDatePicker.IsFilter = True
            Me.ProcessedToDateFilterDatePicker.Height = 23
            Me.ProcessedToDateFilterDatePicker_Label = New Label
            Me.ProcessedToDateFilterDatePicker_Label.IsFilterLabel = True
            Me.ProcessedToDateFilterDatePicker_Label.ForeColor = Color.White
            Me.ProcessedToDateFilterDatePicker_Label.Caption = "Processed To: *"


            Me.ProcessedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ProcessedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox"}
            Me.AssetTypeIDFilterComboBox.IsRequired = True
            Me.AssetTypeIDFilterComboBox.IsFilter = True
            Me.AssetTypeIDFilterComboBox.Height = 23
            Me.AssetTypeIDFilterComboBox_Label = New Label
            Me.AssetTypeIDFilterComboBox_Label.IsFilterLabel = True
            Me.AssetTypeIDFilterComboBox_Label.ForeColor = Color.White
            Me.AssetTypeIDFilterComboBox_Label.Caption = "Asset Type: *"


            Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox"}
            Me.AssetModelIDFilterComboBox.IsFilter = True
            Me.AssetModelIDFilterComboBox.Height = 23
            Me.AssetModelIDFilterComboBox_Label = New Label
            Me.AssetModelIDFilterComboBox_Label.IsFilterLabel = True
            Me.AssetModelIDFilterComboBox_Label.ForeColor = Color.White
            Me.AssetModelIDFilterComboBox_Label.Caption = "Model:"
            Me.AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ServiceContractIDFilterComboBox = New ComboBox() With {.Name = "ServiceContractIDFilterComboBox"}
            Me.ServiceContractIDFilterComboBox.IsFilter = True
            Me.ServiceContractIDFilterComboBox.Height = 23
            Me.ServiceContractIDFilterComboBox_Label = New Label
            Me.ServiceContractIDFilterComboBox_Label.IsFilterLabel = True
            Me.ServiceContractIDFilterComboBox_Label.ForeColor = Color.White
            Me.ServiceContractIDFilterComboBox_Label.Caption = "Service Contract:"
            Me.ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ServiceItemTypeIDFilterComboBox = New ComboBox() With {.Name = "ServiceItemTypeIDFilterComboBox"}
            Me.ServiceItemTypeIDFilterComboBox.IsFilter = True
            Me.ServiceItemTypeIDFilterComboBox.Height = 23
            Me.ServiceItemTypeIDFilterComboBox_Label = New Label
            Me.ServiceItemTypeIDFilterComboBox_Label.IsFilterLabel = True
            Me.ServiceItemTypeIDFilterComboBox_Label.ForeColor = Color.White
            Me.ServiceItemTypeIDFilterComboBox_Label.Caption = "Step Type:"
            Me.ServiceItemTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.ServiceItemTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.FailureCategoryIDFilterComboBox = New ComboBox() With {.Name = "FailureCategoryIDFilterComboBox"}
            Me.FailureCategoryIDFilterComboBox.IsFilter = True
            Me.FailureCategoryIDFilterComboBox.Height = 23
            Me.FailureCategoryIDFilterComboBox_Label = New Label
            Me.FailureCategoryIDFilterComboBox_Label.IsFilterLabel = True
            Me.FailureCategoryIDFilterComboBox_Label.ForeColor = Color.White
            Me.FailureCategoryIDFilterComboBox_Label.Caption = "Failure Category:"
            Me.FailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.FailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.RepairSuccessYNAnswerIDFilterComboBox = New ComboBox() With {.Name = "RepairSuccessYNAnswerIDFilterComboBox"}
            Me.RepairSuccessYNAnswerIDFilterComboBox.IsFilter = True
            Me.RepairSuccessYNAnswerIDFilterComboBox.Height = 23
            Me.RepairSuccessYNAnswerIDFilterComboBox_Label = New Label
            Me.RepairSuccessYNAnswerIDFilterComboBox_Label.IsFilterLabel = True
            Me.RepairSuccessYNAnswerIDFilterComboBox_Label.ForeColor = Color.White
            Me.RepairSuccessYNAnswerIDFilterComboBox_Label.Caption = "Repair Pass/Fail?:"
            Me.RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.RepairSuccessYNAnswerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.FilterAssetServiceItemStatusIDFilterComboBox = New ComboBox() With {.Name = "FilterAssetServiceItemStatusIDFilterComboBox"}
            Me.FilterAssetServiceItemStatusIDFilterComboBox.IsFilter = True
            Me.FilterAssetServiceItemStatusIDFilterComboBox.Height = 23
            Me.FilterAssetServiceItemStatusIDFilterComboBox_Label = New Label
            Me.FilterAssetServiceItemStatusIDFilterComboBox_Label.IsFilterLabel = True
            Me.FilterAssetServiceItemStatusIDFilterComboBox_Label.ForeColor = Color.White
            Me.FilterAssetServiceItemStatusIDFilterComboBox_Label.Caption = "Service Steps:"
            Me.FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.FilterAssetServiceItemStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .PlaceholderText = "Super Filter"}
            Me.AssetSerialNoFilterTextBox.IsFilter = True
            Me.AssetSerialNoFilterTextBox.Height = 23
            Me.AssetSerialNoFilterTextBox_Label = New Label
            Me.AssetSerialNoFilterTextBox_Label.IsFilterLabel = True
            Me.AssetSerialNoFilterTextBox_Label.ForeColor = Color.White
            Me.AssetSerialNoFilterTextBox_Label.Caption = "Serial No:"
            Me.AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.IsInStockFilterCheckBox = New CheckBox() With {.Name = "IsInStockFilterCheckBox"}
            Me.IsInStockFilterCheckBox.IsFilter = True
            Me.IsInStockFilterCheckBox.Height = 23
            Me.IsInStockFilterCheckBox_Label = New Label
            Me.IsInStockFilterCheckBox_Label.IsFilterLabel = True
            Me.IsInStockFilterCheckBox_Label.ForeColor = Color.White
            Me.IsInStockFilterCheckBox_Label.Caption = "In Stock?:"
            Me.IsInStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.IsInStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.IsLastFilterCheckBox = New CheckBox() With {.Name = "IsLastFilterCheckBox"}
            Me.IsLastFilterCheckBox.IsFilter = True
            Me.IsLastFilterCheckBox.Height = 23
            Me.IsLastFilterCheckBox_Label = New Label
            Me.IsLastFilterCheckBox_Label.IsFilterLabel = True
            Me.IsLastFilterCheckBox_Label.ForeColor = Color.White
            Me.IsLastFilterCheckBox_Label.Caption = "Most Recent CO?:"
            Me.IsLastFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HideForAll
            Me.IsLastFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideForAll

            'Grid Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetServiceItemID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETSERVICEITEMID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FailureCategoryID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.FAILURECATEGORYID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterAssetServiceItemStatusID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.FILTERASSETSERVICEITEMSTATUSID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RepairSuccessYNAnswerID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.REPAIRSUCCESSYNANSWERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceContractID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceItemTypeID = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SERVICEITEMTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetSerialNo = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnlyForAll, False, False, False, False, 25, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator119294 = New GridColumn("PostSeparator119294", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 50, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderNo = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SALESORDERNO, ColumnType.Numeric, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            Grid_Columns.ServiceContractName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 50, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 50, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsInStock = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ISINSTOCK, ColumnType.CheckBox, "In Stock?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsLast = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ISLAST, ColumnType.CheckBox, "Most" & vbCrLf & "Recent CO?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceItemFullName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SERVICEITEMFULLNAME, ColumnType.Text, "Service Step", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 83, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FailureCategoryName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.FAILURECATEGORYNAME, ColumnType.Text, "Failure Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 50, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceItemShortNotes = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SERVICEITEMSHORTNOTES, ColumnType.Text, "Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 103, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SoftwareCode = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.SOFTWARECODE, ColumnType.Text, "Report" & vbCrLf & "Value", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 20, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreTestResultText = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.PRETESTRESULTTEXT, ColumnType.Text, "Pre Test" & vbCrLf & "Result", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 19, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostTestResultText = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.POSTTESTRESULTTEXT, ColumnType.Text, "Post Test" & vbCrLf & "Result", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 19, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RepairSuccessYNAnswerName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.REPAIRSUCCESSYNANSWERNAME, ColumnType.Text, "Repair" & vbCrLf & "Pass/Fail?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyForAll, False, False, False, False, 15, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreSeparator119297 = New GridColumn("PreSeparator119297", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetServiceItemStatusName = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETSERVICEITEMSTATUSNAME, ColumnType.Text, "Processing" & vbCrLf & "Step Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnlyForAll, False, False, False, False, 50, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProcessedDateTime = New GridColumn(Silos.AssetServiceItem_CodeAndFailureList.Fields.PROCESSEDDATETIME, ColumnType.Text, "Processed Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnlyForAll, False, False, False, False, Nothing, Nothing, Nothing, "Asset Code and Failures", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

            Me.Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Silos.AssetServiceItem_CodeAndFailureList.Fields.ASSETSERVICEITEMID, PermissionType.HideForAll, False, False, False, False, False, False, "Asset Code and Failures", False, Nothing, Nothing, Nothing, False, False)

            Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")

            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#Region "IFields"

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

#End Region

        Public Property Filter_ValidationLabel As Label
        Public Property AppScreenID As Int32?

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property ExportAssetServiceItem_CodeAndFailureButton As Button

        Public Property ConsignmentClientIDFilterComboBox As ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label

        Public Property ProcessedFromDateFilterDatePicker As DatePicker
        Public Property ProcessedFromDateFilterDatePicker_Label As Label

        Public Property ProcessedToDateFilterDatePicker As DatePicker
        Public Property ProcessedToDateFilterDatePicker_Label As Label

        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label

        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label

        Public Property ServiceContractIDFilterComboBox As ComboBox
        Public Property ServiceContractIDFilterComboBox_Label As Label

        Public Property ServiceItemTypeIDFilterComboBox As ComboBox
        Public Property ServiceItemTypeIDFilterComboBox_Label As Label

        Public Property FailureCategoryIDFilterComboBox As ComboBox
        Public Property FailureCategoryIDFilterComboBox_Label As Label

        Public Property RepairSuccessYNAnswerIDFilterComboBox As ComboBox
        Public Property RepairSuccessYNAnswerIDFilterComboBox_Label As Label

        Public Property FilterAssetServiceItemStatusIDFilterComboBox As ComboBox
        Public Property FilterAssetServiceItemStatusIDFilterComboBox_Label As Label

        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label

        Public Property IsInStockFilterCheckBox As CheckBox
        Public Property IsInStockFilterCheckBox_Label As Label

        Public Property IsLastFilterCheckBox As CheckBox
        Public Property IsLastFilterCheckBox_Label As Label


        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetServiceItemID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property FailureCategoryID As GridColumn
            Public Shared Property FilterAssetServiceItemStatusID As GridColumn
            Public Shared Property RepairSuccessYNAnswerID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property ServiceItemTypeID As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property PostSeparator119294 As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property IsInStock As GridColumn
            Public Shared Property IsLast As GridColumn
            Public Shared Property ServiceItemFullName As GridColumn
            Public Shared Property FailureCategoryName As GridColumn
            Public Shared Property ServiceItemShortNotes As GridColumn
            Public Shared Property SoftwareCode As GridColumn
            Public Shared Property PreTestResultText As GridColumn
            Public Shared Property PostTestResultText As GridColumn
            Public Shared Property RepairSuccessYNAnswerName As GridColumn
            Public Shared Property PreSeparator119297 As GridColumn
            Public Shared Property AssetServiceItemStatusName As GridColumn
            Public Shared Property ProcessedDateTime As GridColumn

        End Structure


        Public Property Grid As Grid

    End Class
End Namespace
