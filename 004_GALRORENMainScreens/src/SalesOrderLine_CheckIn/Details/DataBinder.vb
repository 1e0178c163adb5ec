Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_CheckIn.Details

	Partial Public Class DataBinder

		Private ReadOnly _cfg As Configuration 'Reference to outer class

		Public Property IsDirty As Boolean

		''' <summary>
		''' Allocate
		''' </summary>
		Sub New(configuration As Configuration)
			IsDirty = False
			_cfg = configuration
		End Sub

		''' <summary>
		''' This routine is required by the code generator - do not delete or change signature!
		''' </summary>
		Public Sub Refresh_Grid()

			Dim F As Fields = _cfg.Fields

			Try

				'****************************
				'Load grid etc
				'****************************

				Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_CheckedInList.Get(F.IsCurrentUserFilterCheckBox.IsChecked.Value, F.IsRecentFilterCheckBox.IsChecked.Value, CStr(F.DeliveryPalletStockLocationNameFilterTextBox.Value))

				' Caught below, where the screen is marked to abort and close.
				If Grid_DATA.CacheItem.Success = False Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False) 'Throw error...data may not exist or permissions violation

				F.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.READWRITE
				Dim tbl As DataTable = Grid_DATA.CacheItem.Data

				'****************************
				'Process Display Error texts on grid 
				'****************************

				'Add support columns to grid
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' The ItemArray copies below assume ErrorData has the same columns in the same
				' order as tbl, including the support columns just added.
				If F.Grid.ErrorData IsNot Nothing Then

					Dim notDisplayed As New List(Of String)

					'If table has now more rows than the unfiltered source data then display error buttons
					'Display error text instead of data
					'https://github.com/telerik/winforms/blob/5c5ed74377c95ec1f94d0520129a54ce1f1aef08/87/Examples/CSharp/GridView/Data/DataBinding.cs
					For Each errorRow As DataRow In F.Grid.ErrorData.Rows

						Dim keyValue = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

						If keyValue IsNot Nothing Then

							Dim findRows = From row As DataRow In tbl.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = keyValue
							Dim findRow = From row As DataRow In findRows Select row

							If findRow.Any = False Then
								Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Keeps only the error text from its first "*" onward, so every
								' error text here must contain a "*" and must not be null.
								notDisplayed.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {keyValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
							Else
								'Replace row with error data
								tbl.Rows(tbl.Rows.IndexOf(findRow(0))).ItemArray = errorRow.ItemArray
							End If

						Else
							'New row error - Row should already be on table as notDisplay should be returning all new errored rows
							Dim row As DataRow = tbl.NewRow
							row.ItemArray = errorRow.ItemArray
							' An errored new row has no key, so it is put at the top of the grid.
							tbl.Rows.InsertAt(row, 0)
						End If

					Next

					If notDisplayed.Count > 0 Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, notDisplayed.ToArray)}", False)
					End If

					' The error button shows only if at least one error row made it onto the grid.
					' Keyless new-row errors always count as shown.
					If F.Grid.ErrorData.Rows.Count > notDisplayed.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.VISIBLE
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.INVISIBLE
					End If

					' The error rows replace the loaded values, so the grid now holds unsaved
					' data.
					F.Grid.IsDirty = True

				Else

					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.INVISIBLE
					F.Grid.IsDirty = False

				End If

				' Cleared after the merge so that the next refresh shows plain data unless new
				' errors are set.
				F.Grid.ErrorData = Nothing
				F.Grid.RefreshGrid(tbl, Nothing)

				F.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' This routine is required by the code generator - do not delete or change signature!
		''' </summary>
		Public Sub RefreshMainFilters()

			Dim F As Fields = _cfg.Fields

			' Stops value-change handlers from firing while the filters are set in code.
			WFSV.IsSuppressEvents = True

			If _cfg.IsInitialised = False Then
				F.DeliveryPalletStockLocationNameFilterTextBox.Value = Nothing
				F.IsRecentFilterCheckBox.IsChecked = False
				F.IsCurrentUserFilterCheckBox.IsChecked = False
			End If

			'Set direct spawn values
			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				F.DeliveryPalletStockLocationNameFilterTextBox.Value = _cfg.SpawnParameters.DeliveryPalletStockLocationName
			End If

			' When the screen is opened without a spawn value, it starts filtered to recent lines
			' by the current user. When it is opened with a spawn value, it starts filtered by
			' pallet location only.
			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
				F.IsRecentFilterCheckBox.IsChecked = True
			End If

			If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
				F.IsCurrentUserFilterCheckBox.IsChecked = True
			End If

			WFSV.IsSuppressEvents = False

			'Change filter button permission if invalid filters
			If _cfg.DataBinder.Filters_IsValid Then
				F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.READWRITE
			Else
				F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.INVISIBLE
			End If

			F = Nothing

		End Sub

		''' <summary>
		''' The location filter is required. While it is Nothing, the filter button is hidden, which
		''' is the case on a first open without a spawn value.
		''' </summary>
		Public Function Filters_IsValid() As Boolean

			'Validation function for Filters.
			'Return True if all filter values in screen are valid.  Else return False

			If _cfg.Fields.DeliveryPalletStockLocationNameFilterTextBox.Value Is Nothing Then Return False

			Return True

		End Function

	End Class

End Namespace
