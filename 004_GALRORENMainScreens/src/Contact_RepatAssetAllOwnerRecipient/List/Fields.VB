Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace Contact_RepatAssetAllOwnerRecipient.List
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property Grid As Grid

        Sub New(configuration As Configuration)
            AppScreenID = 5601
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Repat Asset Industry List"
            }

            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Grid
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Repat Asset Industry List"
                }
            GridTab.ControlPermissions.SecurityGroup = "Client Contacts"

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ClientID = New GridColumn(DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ContactID = New GridColumn(DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CONTACTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enable Or PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CLIENTNAME, ColumnType.String, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Client Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ContactName = New GridColumn(DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CONTACTNAME, ColumnType.String, "Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 117, Nothing, Nothing, "Client Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EmailAddress = New GridColumn(DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.EMAILADDRESS, ColumnType.String, "Email Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 100, Nothing, Nothing, "Client Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, "Owner Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enable, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.Fields.CONTACTID,
                            PermissionType.Enable, False, False, False, False, False, False, "Client Contacts", False, Nothing, Nothing, Nothing, False, False)

            ' Tabs
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ContactID As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property ContactName As GridColumn
            Public Shared Property EmailAddress As GridColumn
            Public Shared Property EditClientButton As GridColumn
        End Structure
    End Class
End Namespace

Namespace Contact_RepatAssetAllOwnerRecipient.List
    Friend Module Grid_DATA

        Private _CacheItem As DAL.Framework.CacheItem

        Public Property CacheItem As DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
