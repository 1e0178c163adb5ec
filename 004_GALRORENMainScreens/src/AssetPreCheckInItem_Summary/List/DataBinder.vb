' Loads a date-filtered summary table into the grid, restores rows that carried errors from an
' earlier attempt, and sets whether the error button shows. RefreshMainFilters fills in default
' From/To dates and enables the filter button through Filters_IsValid. Refresh_Grid then reads
' those same two pickers to fetch data. The grid's ErrorData is consumed once per refresh and
' cleared afterwards. Any failure routes through the configuration's abort-and-close path.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetPreCheckInItem_Summary.List
Public Class DataBinder

	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	Public Sub Refresh_Grid()

		With _cfg.Fields

			Try

				' The fetched result stays in Grid_DATA.CacheItem. It is checked for Success
				' before its Data is used, and a failure becomes a ScreenDataException.
				Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.Get(.AddedFromDateFilterDatePicker.Value, .AddedToDateFilterDatePicker.Value)
				If Not Grid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(Grid_DATA.CacheItem)
				Else
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				End If

				Dim gridData As DataTable = Grid_DATA.CacheItem.Data

				' These helper columns are appended with defaults, so every fetched row starts
				' valid and unchanged. The ItemArray copies below depend on ErrorData having this
				' same column layout.
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If .Grid.ErrorData IsNot Nothing Then

					'APPLY EACH ERRORED ROW TO THE ORIGINAL TABLE ROWS...


					Dim errorRows As New List(Of String)

					For Each rowError As DataRow In .Grid.ErrorData.Rows

						Dim xAssetPreCheckInStatusID = rowError.Field(Of Integer?)(Fields.Grid_Columns.AssetPreCheckInStatusID.ColumnName)

						If xAssetPreCheckInStatusID IsNot Nothing Then

							' Matches an errored row to a fresh row by status ID. FirstOrDefault
							' yields Nothing when the row has since left the result set.
							Dim gridRow = (From row As DataRow In gridData.Rows
										   Where row.Field(Of Integer?)(Fields.Grid_Columns.AssetPreCheckInStatusID.ColumnName) = xAssetPreCheckInStatusID
										   Select row).FirstOrDefault

							If gridRow Is Nothing Then
								' Only the error text from the first "*" onward is reported. For
								' example, "x*Bad date" gives "*Bad date", and text without a "*"
								' adds nothing.
								Dim xErrorText As String = If(rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName), "")
								Dim xStarIndex As Integer = xErrorText.IndexOf("*"c)
								errorRows.Add($"{Fields.Grid_Columns.AssetPreCheckInStatusID.ColumnName}: {xAssetPreCheckInStatusID}{vbNewLine}{If(xStarIndex >= 0, String.Concat(xErrorText.Substring(xStarIndex), vbNewLine), "")}")
							Else
								' Overwrites the fresh row in place with the errored values, so
								' the user sees their pending edit and its error flags at the
								' original position.
								gridData.Rows(gridData.Rows.IndexOf(gridRow)).ItemArray = rowError.ItemArray
							End If
						Else
							' A row with no status ID has no server counterpart. It is inserted at
							' the top of the grid.
							Dim gridDataRow = gridData.NewRow
							gridDataRow.ItemArray = rowError.ItemArray
							gridData.Rows.InsertAt(gridDataRow, 0)
						End If

					Next

					If errorRows.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorRows.ToArray)}")
					End If

					' The button shows if at least one error row landed on the grid. For example,
					' 3 error rows with 1 unmatched gives 3 > 1, so it is visible. With all 3
					' unmatched it is disabled.
					If .Grid.ErrorData.Rows.Count > errorRows.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					' Restored error rows are unsaved edits, so the grid is marked dirty. A clean
					' load clears the flag.
					.Grid.IsDirty = True
				Else

					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					.Grid.IsDirty = False
				End If

				' Clearing ErrorData means a later refresh will not reapply the same errors.
				.Grid.ErrorData = Nothing
				.Grid.RefreshGrid(gridData)

				.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs after either catch, so both failure paths reach the critical-error handler.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End With

	End Sub

	Public Sub RefreshMainFilters()

		With _cfg.Fields

			' Events are suppressed while defaults are written, and re-enabled before the button
			' state is evaluated.
			WFSV.IsSuppressEvents = True

			If Not _cfg.IsInitialised Then
				.AddedFromDateFilterDatePicker.Value = Nothing
				.AddedToDateFilterDatePicker.Value = Nothing
			End If

			' Defaults to the first of the current month. For example, day 17 gives AddDays(-16).
			' A Nothing SysDate propagates Nothing.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .AddedFromDateFilterDatePicker.Value = SysDate?.AddDays((SysDate?.Day - 1) * -1)

			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .AddedToDateFilterDatePicker.Value = SysDate

			WFSV.IsSuppressEvents = False

			If _cfg.DataBinder.Filters_IsValid() Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
			End If

		End With

	End Sub

	Public Function Filters_IsValid() As Boolean

		With _cfg.Fields

			' A missing date on either picker fails validation, which disables the filter button.
			' Each present date must also fall within its picker's MinValue..MaxValue.
			If Not .AddedFromDateFilterDatePicker.Value.HasValue Then Return False
			If Not .AddedToDateFilterDatePicker.Value.HasValue Then Return False

			If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso
				.AddedFromDateFilterDatePicker.Value < .AddedFromDateFilterDatePicker.MinValue Then Return False

			If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso
				.AddedFromDateFilterDatePicker.Value > .AddedFromDateFilterDatePicker.MaxValue Then Return False

			If .AddedToDateFilterDatePicker.Value.HasValue AndAlso
				.AddedToDateFilterDatePicker.Value < .AddedToDateFilterDatePicker.MinValue Then Return False

			If .AddedToDateFilterDatePicker.Value.HasValue AndAlso
				.AddedToDateFilterDatePicker.Value > .AddedToDateFilterDatePicker.MaxValue Then Return False

		End With

		Return True

	End Function

End Class
End Namespace
