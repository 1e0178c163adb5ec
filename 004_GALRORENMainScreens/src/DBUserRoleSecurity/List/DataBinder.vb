Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' Loads the role permission rows into the grid. Written after RemoteServer.List's binder.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Gives access to the Fields whose grid is filled and to the abort state that errors are
        ''' reported through.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Errors are caught and reported here rather than passed to the caller. A failed load
        ''' leaves IsAbortAndClose set, which Configuration.Refresh checks right after calling
        ''' RefreshGrids_GridTab.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    Grid_DATA.CacheItem = APSV.DataLayer.DBUserRoleSecurity.Get()
                    ' A data-layer result that reports failure becomes a ScreenDataException
                    ' carrying the cache item. The first Catch below turns it into an abort, so
                    ' the grid is never bound to a failed result.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    Dim dt = Grid_DATA.CacheItem.Data
                    ' These columns back the hidden bookkeeping grid columns with matching
                    ' ColumnNames. Freshly loaded rows start valid, unchanged, not deleted and
                    ' with no error text. The Contains check skips any name the table already has,
                    ' since DataColumnCollection.Add throws on a duplicate name.
                    For Each col As DataColumn In New DataColumn() {
                        New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True},
                        New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
                        New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
                        New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
                        New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}}
                        If Not dt.Columns.Contains(col.ColumnName) Then dt.Columns.Add(col)
                    Next
                    ' Dirty is cleared before binding so that loaded rows are not counted as user
                    ' edits.
                    .Grid.IsDirty = False
                    .Grid.RefreshGrid(dt, Nothing)
                    ' Permissions are applied after binding, so the runtime Enabled state set
                    ' above takes effect on the rows just loaded.
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

    End Class

End Namespace
