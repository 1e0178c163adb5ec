Imports GALROREN.Common.Structures

Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List

	''' <summary>
	''' Loads the summary grid. The list has no filters and is read-only, so there is no save
	''' and no carried-over row errors. Written after SalesOrderLine_ForeignAssetConfirmedSummary.List.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Reloads from the data layer and adds the grid's system columns. Any failure ends in
		''' SetAbortAndClose, and the Finally block closes the screen.
		''' </summary>
		Public Sub Refresh_Grid()

			Dim f As Fields = _cfg.Fields

			Try

				Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.Get()
				If Grid_DATA.CacheItem.Success = False Then
					Throw New ScreenDataException(Grid_DATA.CacheItem)
				End If

				f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Allow

				Dim gridData As DataTable = Grid_DATA.CacheItem.Data

				' Adding columns with a DefaultValue fills every loaded row, so each row starts
				' valid, not deleted, unchanged and error-free.
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				f.Grid.IsDirty = False
				f.Grid.ErrorData = Nothing
				f.Grid.RefreshGrid(gridData, Nothing)

				f.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

	End Class

End Namespace
