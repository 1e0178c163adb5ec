Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace RemoteServer.List
    ''' <summary>
    ''' The remote servers grid: one row per host the program reaches (usp_System_GetRemoteServer),
    ''' with Add in the header and an edit button per row. Written after EventLog.List's fields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The owning configuration; the constructor hands it to the tab strip's custom key
        ''' handling.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddRemoteServerButton As Buttons.Button
        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' The column definitions are Shared, so one set exists for the whole application and each
        ''' new Fields replaces it. The grid is given this structure's type, and BusinessLogic and
        ''' DataBinder read the columns through it without an instance.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six COLUMN_ columns are hidden status columns. DataBinder adds DataColumns named
            ''' by the ColumnName of five of them, all but COLUMN_ERRORBUTTON.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            ''' <summary>
            ''' Read by BusinessLogic.Grid_ButtonClick to choose which server the editor opens; an
            ''' empty value opens nothing.
            ''' </summary>
            Public Shared Property RemoteServerID As Controls.Grids.GridColumn
            Public Shared Property ServerTypeID As Controls.Grids.GridColumn
            Public Shared Property ServerTypeName As Controls.Grids.GridColumn
            Public Shared Property AdminName As Controls.Grids.GridColumn
            Public Shared Property DisplayName As Controls.Grids.GridColumn
            Public Shared Property ServerName As Controls.Grids.GridColumn
            Public Shared Property Port As Controls.Grids.GridColumn
            Public Shared Property IsSecure As Controls.Grids.GridColumn
            Public Shared Property UserName As Controls.Grids.GridColumn
            Public Shared Property RootFolder As Controls.Grids.GridColumn
            Public Shared Property EditRemoteServerButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' GridTab is created before the tab strip that is built from it, and every column is
        ''' assigned before the grid is constructed with the column structure's type.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Remote Servers"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is read from the current user once, here. Configuration creates Fields
            ' only while its field is Nothing, so the text stays as it was at first creation.
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            Me.AddRemoteServerButton = New Buttons.Button() With {.Caption = "&Add Remote Server", .Name = "ADDREMOTESERVERBUTTON", .Height = 29, .IsDataAction = True}
            ' The "System" group is the same one Initialise checks before the screen opens;
            ' ApplyInitialPermissions applies it to this button and to the tab.
            Me.AddRemoteServerButton.ControlPermissions.SecurityGroup = "System"
            ' The name "Grid" is matched by string in the tab strip's default, in View's SelectTab
            ' and AddTabToTabDock calls, and in the Select Case of Configuration.Refresh, so all
            ' must change together.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Remote Servers"}
            Me.GridTab.ControlPermissions.SecurityGroup = "System"

            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' The error button column is the only status column given a width (21) and pinned to
            ' the left edge; like the others, it starts hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' The ID columns are named by the RemoteServer data layer's field constants, like
            ' every data column below, and are hidden; RemoteServerID is also the grid's key
            ' column.
            Grid_Columns.RemoteServerID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.ServerTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.SERVERTYPEID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' The visible data columns are read only (PermissionType.Read) and tied to the System
            ' group, so a user's rights on that group govern them.
            Grid_Columns.ServerTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.SERVERTYPENAME, Controls.Grids.ColumnType.Text, "Server Type", 110, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.AdminName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.ADMINNAME, Controls.Grids.ColumnType.Text, "Admin Name", 130, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.DisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME, Controls.Grids.ColumnType.Text, "Display Name", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.ServerName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.SERVERNAME, Controls.Grids.ColumnType.Text, "Server", 160, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.Port = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.PORT, Controls.Grids.ColumnType.Number, "Port", 60, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.IsSecure = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.ISSECURE, Controls.Grids.ColumnType.CheckBox, "Secure?", 60, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.UserName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.USERNAME, Controls.Grids.ColumnType.Text, "User Name", 130, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.RootFolder = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RemoteServer.Fields.ROOTFOLDER, Controls.Grids.ColumnType.Text, "Root Folder", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="System")
            ' Its name is the GRID_EDITREMOTESERVERBUTTON constant that Grid_ButtonClick compares
            ' against, and Grid_RowDoubleClick reads its current permission, so this column gates
            ' both ways into the editor. It is pinned to the right edge.
            Grid_Columns.EditRemoteServerButton = New Controls.Grids.GridColumn(GRID_EDITREMOTESERVERBUTTON, Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, True, securityGroup:="System")

            ' The grid's key is the REMOTESERVERID field, the same one the hidden RemoteServerID
            ' column holds, and its security group is System, like the columns.
            Me.Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, PermissionType.Ignore, False, False, True, False, False, False, "System", False, Nothing, Nothing, Nothing, False, False)
            ' A single-tab strip whose default is "Grid", so Tabs.SelectDefaultTab in
            ' Configuration.Initialise lands on it.
            Me.Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

    End Class

End Namespace
