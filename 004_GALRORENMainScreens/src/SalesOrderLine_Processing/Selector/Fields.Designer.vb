Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrderLine_Processing.Selector
Public Class Fields
	Implements RalnoRo.WinForms.Interfaces.IFields

	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


	Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox




	Public Property AssetSerialNo As String = Nothing
	Public Property SalesOrderLineID As Integer? = Nothing
	Public Property IsAutoSelect As Boolean? = Nothing

	Public Sub New(configuration As Configuration)
		Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label
		Me.HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14, False, False)
		Me.HeaderPanelTitleLabel.ForeColor = Color.White
		Me.HeaderPanelTitleLabel.Caption = "Consignment Asset for Processing"
		Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label
		Me.HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12, False, False)
		Me.HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

		Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button
		Me.MainCancelButton.Caption = "&Cancel"
		Me.MainCancelButton.DefaultTabStop = False

		Me.MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button
		Me.MainClearButton.Caption = "C&lear"
		Me.MainClearButton.DefaultTabStop = False




		Me.SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label
		Me.SearchTextBox_Label.Caption = "Serial No:"
		Me.SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
		Me.SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Me.SearchTextBox.Name = "SearchTextBox"
		Me.SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
		Me.SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite


		Grid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.SalesOrderLineID, RalnoRo.WinForms.Controls.Grids.ColumnType.BigInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.TrafficLightID, RalnoRo.WinForms.Controls.Grids.ColumnType.BigInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.AssetSerialNo, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.PostSeparator104763 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator104763", RalnoRo.WinForms.Controls.Grids.ColumnType.HorizontalSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ServiceContractName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ServiceContractName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AssetStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.AssetStatusName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Asset" & ControlChars.NewLine & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.PostSeparator104768 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator104768", RalnoRo.WinForms.Controls.Grids.ColumnType.HorizontalSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ConsignmentClientName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Consignment" & ControlChars.NewLine & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.WeighbridgeTicketName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.WeighbridgeTicketName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Receipt" & ControlChars.NewLine & "Ref No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.PreSeparator104764 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator104764", RalnoRo.WinForms.Controls.Grids.ColumnType.HorizontalSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.AssetTypeName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.AssetModelName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ManufacturerName, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ModuleSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ModuleSerialNo, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Module Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.SelectButton, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.SalesOrderLineID, RalnoRo.WinForms.Security.PermissionType.ReadWrite, False, False, True, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
	End Sub


	Friend Structure Grid_Columns
		Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property PostSeparator104763 As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ServiceContractName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property PostSeparator104768 As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property WeighbridgeTicketName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property PreSeparator104764 As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ModuleSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn
	End Structure
	Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

	Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label
End Class
End Namespace
