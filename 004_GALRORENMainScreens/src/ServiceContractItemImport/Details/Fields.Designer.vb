Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers.StyleHelper

Namespace ServiceContractItemImport.Details
Public Class Fields
    Implements IFields

#Region " Backing Variables "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " IFields Interface "

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 5433
    Public Property Tabs As TabStrip
    Public Property ServiceContractItem_ValidImportTab As Tab
    Public Property ServiceContractItem_InvalidImportTab As Tab

    ''' <summary>
    ''' Remove these Assets from Quarantine button
    ''' </summary>
    Public Property CommitImportButton As Button

    ''' <summary>
    ''' Cancel Import button
    ''' </summary>
    Public Property CancelImportButton As Button

    ''' <summary>
    ''' LEAVE INVALID ROW(S)
    ''' </summary>
    Public Property DiscardInvalidRowsButton As Button

    ''' <summary>
    ''' EXPORT INVALID ROW(S)
    ''' </summary>
    Public Property ExportServiceContractItem_InvalidRowsButton As Button

    ''' <summary>
    ''' Service Contract >> button
    ''' </summary>
    Public Property EditServiceContractButton As Button

    Public Property ClientID As Integer?
    Public Property HasInvalidImport As Boolean?
    Public Property HasNoServiceContractItemImport As Boolean?
    Public Property HasServiceContractItemImport_Remove As Boolean?
    Public Property HasValidImport As Boolean?
    Public Property ServiceContractFullName As String
    Public Property ServiceContractID As Integer?

#End Region

#Region " Grids "

#Region " ServiceContractItem_ValidImport "

    Public Property ServiceContractItem_ValidImportGrid As Grid

    Friend Structure ServiceContractItem_ValidImportGrid_Columns

        Public Shared Property [COLUMN_ISVALID] As GridColumn
        Public Shared Property [COLUMN_HASCHANGED] As GridColumn
        Public Shared Property [COLUMN_ISDELETED] As GridColumn
        Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
        Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
        Public Shared Property [COLUMN_ERRORTEXT] As GridColumn
        Public Shared Property [ImportItemID] As GridColumn
        Public Shared Property [ServiceContractID] As GridColumn
        Public Shared Property [RowNo] As GridColumn
        Public Shared Property [AssetSerialNo] As GridColumn
        Public Shared Property [AssetTypeName] As GridColumn

    End Structure

#End Region

#Region " ServiceContractItem_InvalidImport "

    Public Property ServiceContractItem_InvalidImportGrid As Grid

    Friend Structure ServiceContractItem_InvalidImportGrid_Columns

        Public Shared Property [COLUMN_ISVALID] As GridColumn
        Public Shared Property [COLUMN_HASCHANGED] As GridColumn
        Public Shared Property [COLUMN_ISDELETED] As GridColumn
        Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
        Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
        Public Shared Property [COLUMN_ERRORTEXT] As GridColumn
        Public Shared Property [ImportItemID] As GridColumn
        Public Shared Property [ServiceContractID] As GridColumn
        Public Shared Property [RowNo] As GridColumn
        Public Shared Property [AssetSerialNo] As GridColumn
        Public Shared Property [AssetTypeName] As GridColumn
        Public Shared Property [ErrorMessage] As GridColumn
        Public Shared Property [ShortErrorMessage] As GridColumn
        Public Shared Property [EditServiceContractItemImportButton] As GridColumn

    End Structure

#End Region

#End Region


#Region " Constructor "

    Public Sub New(ByVal configuration As Configuration)

        Me._cfg = configuration

        Me.HeaderPanelTitleLabel = New Label With {.Font = GetFont(14.0F, False, False), .ForeColor = Drawing.Color.White, .Caption = "Import Quarantine Assets"}
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = GetFont(12.0F, False, False), .ForeColor = Drawing.Color.Yellow}
        Me.HeaderPanelUserInfoLabel = New Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = GetFont(8.25F, False, False), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

        Me.ServiceContractItem_ValidImportTab = New Tab With {.Name = "ServiceContractItem_ValidImport", .Caption = "Valid Rows"}
        Me.ServiceContractItem_ValidImportTab.ControlPermissions.SecurityGroup = "Service Contracts"
        Me.ServiceContractItem_InvalidImportTab = New Tab With {.Name = "ServiceContractItem_InvalidImport", .Caption = "Invalid Rows"}
        Me.ServiceContractItem_InvalidImportTab.ControlPermissions.SecurityGroup = "Service Contracts"

        Me.CommitImportButton = New Button With {.Caption = "Remove these &Assets from Quarantine", .Name = "CommitImport", .Height = 29, .IsDataAction = True}
        Me.CommitImportButton.ControlPermissions.SecurityGroup = "Service Contracts"
        Me.CancelImportButton = New Button With {.Caption = "Cancel Im&port", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
        Me.CancelImportButton.ControlPermissions.SecurityGroup = "Service Contracts"
        Me.DiscardInvalidRowsButton = New Button With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
        Me.DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Service Contracts"
        Me.ExportServiceContractItem_InvalidRowsButton = New Button With {.Caption = "Export Inva&lid Row(s) to Excel", .Name = "ExportServiceContractItem_InvalidRows", .Height = 29, .IsDataAction = False}
        Me.ExportServiceContractItem_InvalidRowsButton.ControlPermissions.SecurityGroup = "Service Contracts"
        Me.EditServiceContractButton = New Button With {.Caption = "Service Co&ntract >>", .Name = "EditServiceContract", .Height = 29, .IsDataAction = False}
        Me.EditServiceContractButton.ControlPermissions.SecurityGroup = "Service Contracts"

        ServiceContractItem_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.ImportItemID = New GridColumn(Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.IMPORTITEMID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.ServiceContractID = New GridColumn(Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.SERVICECONTRACTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.RowNo = New GridColumn(Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ServiceContractItem_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_ValidImportGrid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 25, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.ServiceContractItem_ValidImportGrid = New Grid("ServiceContractItem_ValidImportGrid", GetType(ServiceContractItem_ValidImportGrid_Columns), Common.DAL.Silos.ServiceContractItem_ValidImport.Fields.IMPORTITEMID, PermissionType.InheritFromControl, False, False, False, False, False, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)

        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.ImportItemID = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.IMPORTITEMID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.ServiceContractID = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.SERVICECONTRACTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.RowNo = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.SecurityGroup, False, False, False, False, 103, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ServiceContractItem_InvalidImportGrid_Columns.EditServiceContractItemImportButton = New GridColumn("SERVICECONTRACTITEM_INVALIDIMPORTGRID_EDITSERVICECONTRACTITEMIMPORTBUTTON", ColumnType.Button, "Error Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.InheritFromControl, True, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.ServiceContractItem_InvalidImportGrid = New Grid("ServiceContractItem_InvalidImportGrid", GetType(ServiceContractItem_InvalidImportGrid_Columns), Common.DAL.Silos.ServiceContractItem_InvalidImport.Fields.IMPORTITEMID, PermissionType.InheritFromControl, False, False, False, False, False, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)

        Me.Tabs = New TabStrip(New List(Of Tab)({Me.ServiceContractItem_ValidImportTab, Me.ServiceContractItem_InvalidImportTab}), "ServiceContractItem_ValidImport")
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)

    End Sub

#End Region

End Class
End Namespace
