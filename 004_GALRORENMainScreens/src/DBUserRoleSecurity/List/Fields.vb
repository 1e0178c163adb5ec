Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUserRoleSecurity.List
    ''' <summary>
    ''' The role permissions grid: one row per role and security group
    ''' (usp_Permissions_GetDBUserRoleSecurity), with an edit button per row. Written after RemoteServer.List's fields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Used only to attach the configuration's custom key handlers to the tab strip.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' The members are Shared, so each new Fields instance overwrites the same columns.
        ''' BusinessLogic and DataBinder read them through the type, and the Grid receives
        ''' GetType(Grid_Columns).
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            Public Shared Property UserRoleSecurityID As Controls.Grids.GridColumn
            Public Shared Property UserRoleID As Controls.Grids.GridColumn
            Public Shared Property SecurityGroupID As Controls.Grids.GridColumn
            Public Shared Property PermissionTypeID As Controls.Grids.GridColumn
            Public Shared Property UserRoleName As Controls.Grids.GridColumn
            Public Shared Property SecurityGroupName As Controls.Grids.GridColumn
            Public Shared Property PermissionTypeName As Controls.Grids.GridColumn
            Public Shared Property EditDBUserRoleSecurityButton As Controls.Grids.GridColumn
        End Structure

        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            ' The title caption is fixed. The subtitle gets no caption here.
            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Role Permissions"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption joins the current user's display name and role with " - ". A display
            ' name X with role Y shows as "X - Y".
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Role Permissions"}
            ' This is the same security group that Configuration.Initialise checks for
            ' AccessDenied. ApplyInitialPermissions applies this tab's permission.
            Me.GridTab.ControlPermissions.SecurityGroup = "User Roles"

            ' These hidden columns carry the per-row state that DataBinder adds to the data table
            ' under the same ColumnNames.
            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' Unlike the other bookkeeping columns, the error button has a fixed width of 21 and
            ' is pinned to the left, though it starts hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' usp_Permissions_GetDBUserRoleSecurity's columns; its Silo names no Fields of its own.
            Grid_Columns.UserRoleSecurityID = New Controls.Grids.GridColumn("USERROLESECURITYID", Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' The ID columns are numeric and hidden. USERROLESECURITYID also serves as the grid's
            ' key and as the value passed to the editor.
            Grid_Columns.UserRoleID = New Controls.Grids.GridColumn("USERROLEID", Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.SecurityGroupID = New Controls.Grids.GridColumn("SECURITYGROUPID", Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.PermissionTypeID = New Controls.Grids.GridColumn("PERMISSIONTYPEID", Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' The visible columns are read-only under "User Roles". Security Group gets no width,
            ' unlike the fixed 160 and 140 of its neighbours.
            Grid_Columns.UserRoleName = New Controls.Grids.GridColumn("USERROLENAME", Controls.Grids.ColumnType.Text, "User Role", 160, designPermissionType:=PermissionType.Read, securityGroup:="User Roles")
            Grid_Columns.SecurityGroupName = New Controls.Grids.GridColumn("SECURITYGROUPNAME", Controls.Grids.ColumnType.Text, "Security Group", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="User Roles")
            Grid_Columns.PermissionTypeName = New Controls.Grids.GridColumn("PERMISSIONTYPENAME", Controls.Grids.ColumnType.Text, "Permission", 140, designPermissionType:=PermissionType.Read, securityGroup:="User Roles")
            ' The column name GRID_EDITDBUSERROLESECURITYBUTTON is what Grid_ButtonClick compares
            ' against, so both must use the same constant. The ">>" button is pinned right at 29
            ' wide.
            Grid_Columns.EditDBUserRoleSecurityButton = New Controls.Grids.GridColumn(GRID_EDITDBUSERROLESECURITYBUTTON, Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, True, securityGroup:="User Roles")

            ' The Grid is built after every Grid_Columns member is set, since it receives the
            ' structure's type. "USERROLESECURITYID" names the key column.
            Me.Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), "USERROLESECURITYID", PermissionType.Ignore, False, False, True, False, False, False, "User Roles", False, Nothing, Nothing, Nothing, False, False)
            ' "Grid" is the only tab and the default. The name must match View.Initialise,
            ' View.CreateScreen and the Select Case in Configuration.Refresh.
            Me.Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' The configuration is passed so that the tab strip routes keys through its handlers.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

    End Class

End Namespace
