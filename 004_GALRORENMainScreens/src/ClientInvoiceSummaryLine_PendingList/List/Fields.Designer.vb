Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ClientInvoiceSummaryLine_PendingList.List
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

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
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property ExportClientInvoiceSummaryLine_PendingListButton As Button
    Public Property ClientIDFilterComboBox As ComboBox
    Public Property ClientIDFilterComboBox_Label As Label
    Public Property SalesOrderIDFilterSelector As NonMaskedTextBox
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderIDFilterSelector_Button As Button
    Public Property SalesOrderIDFilterSelector_Label As Label
    Public Property ClientInvoiceGroupIDFilterComboBox As ComboBox
    Public Property ClientInvoiceGroupIDFilterComboBox_Label As Label
    Public Property InvoiceLineTypeIDFilterComboBox As ComboBox
    Public Property InvoiceLineTypeIDFilterComboBox_Label As Label
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    Public Property HazardousBatteryConsignmentClientIDFilterComboBox As ComboBox
    Public Property HazardousBatteryConsignmentClientIDFilterComboBox_Label As Label
    Public Property Grid As Grid

    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientInvoiceGroupID As GridColumn
        Public Shared Property HazardousBatteryConsignmentClientID As GridColumn
        Public Shared Property InvoiceLineTypeID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property ClientInvoiceGroupName As GridColumn
        Public Shared Property PostSeparator135928 As GridColumn
        Public Shared Property InvoiceLineTypeName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property HazardousBatteryConsignmentClientName As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property TotalPriceExcVAT As GridColumn
        Public Shared Property PreSeparator136167 As GridColumn
        Public Shared Property ClientInvoiceLineStatusName As GridColumn
        Public Shared Property ViewClientInvoiceLine_SummaryButton As GridColumn
    End Structure

    Public Sub New(configuration As Configuration)

        AppScreenID = 6085
        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Pending Invoice Lines"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
        GridTab = New Tab With {.Name = "Grid", .Caption = "Pending Invoice Lines"}
        GridTab.ControlPermissions.SecurityGroup = "Client Invoices"
        ExportClientInvoiceSummaryLine_PendingListButton = New Button With {.Caption = "Ex&port to Excel", .Name = "ExportClientInvoiceSummaryLine_PendingList", .Height = 29, .IsDataAction = False}
        ExportClientInvoiceSummaryLine_PendingListButton.ControlPermissions.SecurityGroup = "Client Invoices"
        ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client: *"}
        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        SalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.View
        SalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
        SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        SalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}
        ClientInvoiceGroupIDFilterComboBox = New ComboBox With {.Name = "ClientInvoiceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ClientInvoiceGroupIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Group:"}
        ClientInvoiceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoiceLineTypeIDFilterComboBox = New ComboBox With {.Name = "InvoiceLineTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        InvoiceLineTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        InvoiceLineTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Line Type:"}
        InvoiceLineTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        HazardousBatteryConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "HazardousBatteryConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        HazardousBatteryConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazardous Battery Client:"}
        HazardousBatteryConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.ASSETTYPEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientInvoiceGroupID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTINVOICEGROUPID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardousBatteryConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.INVOICELINETYPEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.SALESORDERID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.TRAFFICLIGHTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderNo = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.SALESORDERNO, ColumnType.Decimal, $"Consignment{vbCrLf}Order No", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.ClientInvoiceGroupName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTINVOICEGROUPNAME, ColumnType.Text, "Invoice Group", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator135928 = New GridColumn("PostSeparator135928", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.INVOICELINETYPENAME, ColumnType.Text, "Invoice Line Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardousBatteryConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.Text, $"Hazardous Battery{vbCrLf}Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ItemQty = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.ITEMQTY, ColumnType.Decimal, $"Item{vbCrLf}Qty", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.TotalPriceExcVAT = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.TOTALPRICEEXCVAT, ColumnType.Decimal, $"Total{vbCrLf}Exc VAT", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.PreSeparator136167 = New GridColumn("PreSeparator136167", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientInvoiceLineStatusName = New GridColumn(GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ViewClientInvoiceLine_SummaryButton = New GridColumn("GRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON", ColumnType.Button, "Invoiceable Activity >>", 167, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.INVOICELINETYPEID, PermissionType.Edit, False, False, True, False, False, False, "Client Invoices", False, Nothing, Nothing, Nothing, False, False)
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace
