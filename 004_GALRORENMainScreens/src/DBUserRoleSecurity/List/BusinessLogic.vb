Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' Event handlers of the role permissions list: the edit button (and a double click) opens
    ''' DBUserRoleSecurity.Editor for the row's permission; a saved editor reloads the list.
    ''' Written after RemoteServer.List's business logic.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen's configuration; every handler reads the grid, the binder and IsInitialised
        ''' through it, so it must be the Configuration that created this instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Sub KeyDown(e As KeyEventArgs)
        End Sub

        ''' <summary>
        ''' The grid reloads only on the first Refresh after ShowScreen (IsInitialised still False)
        ''' or when the cached data is gone or expired. For example, after OpenEditor clears
        ''' CacheItem, IsValid returns False and Refresh_Grid runs again; otherwise the grid keeps
        ''' its current rows.
        ''' </summary>
        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            ' A row whose UserRoleSecurityID cell is Nothing opens no editor. Clicks on any other
            ' button column are ignored here.
            If buttonName = GRID_EDITDBUSERROLESECURITYBUTTON AndAlso row(Fields.Grid_Columns.UserRoleSecurityID) IsNot Nothing Then
                OpenEditor(New Editor.SpawnParameters With {.UserRoleSecurityID = row(Fields.Grid_Columns.UserRoleSecurityID)})
            End If
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            ' A double click takes the same path as the edit button, but only while that button's
            ' column is Enabled. A user who cannot press the button cannot reach the editor this
            ' way either.
            If Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                Grid_ButtonClick(sender, GRID_EDITDBUSERROLESECURITYBUTTON, row)
            End If
        End Sub

        Private Sub OpenEditor(spawnParameters As Editor.SpawnParameters)
            Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), spawnParameters)
            ' The list reloads unless the dialog was cancelled with no row-version validation. A
            ' cancel that hit a row-version check still reloads. Clearing CacheItem makes
            ' Grid_DATA.IsValid fail, so Refresh refetches instead of reusing the old rows.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
        End Sub

    End Class

End Namespace
