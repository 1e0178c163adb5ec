' Loads the asset storage report screen's filter lists and its two grids from the data layer, and
' checks whether the filter panel is complete. RefreshMainFilters fills the three filter combo
' boxes and uses Filters_IsValid to decide whether the filter button is shown. The two grid
' refresh methods read the date, model, type and client filter values to fetch detail and summary
' rows. Each grid refresh appends five helper columns to the fetched table, merges any rows held
' in the grid's ErrorData back in, clears ErrorData and rebinds the grid. Grid refresh failures
' set the configuration's abort-and-close state, which then raises MainForm.ScreenCriticalError.
Imports System.Data.SqlTypes
Imports System.Linq

Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers.ControlGridFunctionHelper

Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums

Namespace AssetStorage_Report.Details
	''' <summary>
	''' Keeps only the screen configuration. Controls are reached through _cfg.Fields, and fetched
	''' results are kept in the *_DATA cache holders.
	''' </summary>
	Public Class DataBinder

#Region " --- Properties / Declarations --- "

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Neither grid refresh sets this flag; they set each grid's own IsDirty instead.
		''' </summary>
		Public Property IsDirty As Boolean = False


#End Region

#Region " --- Constructors / Initialization --- "

		Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

#End Region

#Region " --- Module Level Functions --- "

#Region " --- Grid Refresh Functions --- "

		Public Sub Refresh_AssetStorageGrid()
			With _cfg.Fields
				Try
					' Type and model may be unselected and passed as Nothing. Filters_IsValid
					' requires both dates and the client before the filter button is shown.
					AssetStorageGrid_DATA.CacheItem = APSV.DataLayer.AssetStorage_List.Get(
					CType(.FromDateFilterDatePicker, DateTimePicker).Value,
					CType(.ToDateFilterDatePicker, DateTimePicker).Value,
					.AssetModelIDFilterComboBox.SelectedValue,
					.AssetTypeIDFilterComboBox.SelectedValue,
					.ConsignmentClientIDFilterComboBox.SelectedValue
					)
					' A failed fetch becomes a ScreenDataException, so the first Catch below
					' records it and the Finally block raises the critical-error screen.
					If Not AssetStorageGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(AssetStorageGrid_DATA.CacheItem, False, False)
					.AssetStorageGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

					Dim dt As DataTable = AssetStorageGrid_DATA.CacheItem.Data

					' The five helper columns are added before the merge. Error rows' ItemArray
					' values then have matching columns to land in; assigning more values than the
					' table has columns throws.
					dt.Columns.Add(New DataColumn(Fields.AssetStorageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					dt.Columns.Add(New DataColumn(Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					'instead of clearing the data, add new data from web server
					If .AssetStorageGrid.ErrorData IsNot Nothing Then
						' Collects a description for each keyed error row whose target row is no
						' longer in the fresh data. The count of these descriptions also drives
						' the error button's visibility below.
						Dim errorAffectedIDs As New List(Of String)
						For Each err_row As DataRow In .AssetStorageGrid.ErrorData.Rows
							' SalesOrderLineID is the key. A null key marks an error row with no
							' server row, which is inserted at the top instead of matched.
							Dim uid As Integer? = err_row.Field(Of Integer?)(Fields.AssetStorageGrid_Columns.SalesOrderLineID.ColumnName)
							If uid.HasValue Then
								'get the existing row
								Dim existing_row_s = From row As DataRow In dt.Rows.Cast(Of Object)() Select row Where row.Field(Of Integer?)(Fields.AssetStorageGrid_Columns.SalesOrderLineID.ColumnName) = uid
								If existing_row_s.Any Then
									'if it exists, replace with the error row
									dt.Rows(dt.Rows.IndexOf(existing_row_s(0))).ItemArray = err_row.ItemArray
								Else
									'if it no longer exists, add an description of the error to our log
									'AND do NOT add this error to the grid's error list
									Dim errorText As String = err_row.Field(Of String)(Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Text from the first "*" onward is appended only when the
									' asterisk is past position 0. For example, "Qty invalid *dup"
									' gives IndexOf 12 and appends "*dup"; "*dup" alone gives 0
									' and appends nothing from the text.
									errorAffectedIDs.Add($"{Fields.AssetStorageGrid_Columns.SalesOrderLineID.ColumnName}: {uid}{Chr(13) & Chr(10)}{If((If(errorText.IndexOf("*"c) > 0, errorText.Substring(errorText.IndexOf("*"c)), Nothing) & vbCrLf), "")}")
								End If
							Else
								' An unkeyed error row is copied into a new row of dt, because a
								' DataRow can belong to only one table.
								Dim new_row As DataRow = dt.NewRow
								new_row.ItemArray = err_row.ItemArray
								dt.Rows.InsertAt(new_row, 0)
							End If
						Next
						If errorAffectedIDs.Count > 0 Then
							MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorAffectedIDs.ToArray())}")
						End If
						' The button stays visible while at least one error row reached the grid.
						' Example: 3 error rows with 1 missing gives 3 > 1, so ReadOnly; 2 rows
						' both missing gives 2 > 2, false, so Invisible.
						If .AssetStorageGrid.ErrorData.Rows.Count > errorAffectedIDs.Count Then
							Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
						Else
							Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
						End If
						' Error rows put back into the grid count as pending changes, so the grid
						' is marked dirty.
						.AssetStorageGrid.IsDirty = True
					Else
						Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
						.AssetStorageGrid.IsDirty = False
					End If
					' ErrorData is cleared so a later refresh does not merge the same errors
					' again.
					.AssetStorageGrid.ErrorData = Nothing
					.AssetStorageGrid.RefreshGrid(dt)

					.AssetStorageGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					' Passes the exception's parameter and user-facing texts along. The general
					' Catch below records only the exception.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					' Runs after either Catch, so any recorded failure ends on the critical-error
					' screen.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Same flow as Refresh_AssetStorageGrid, using the summary list fetch and the summary
		''' grid's columns and error data.
		''' </summary>
		Public Sub Refresh_AssetStorage_SummaryGrid()
			With _cfg.Fields
				Try
					AssetStorage_SummaryGrid_DATA.CacheItem = APSV.DataLayer.AssetStorage_SummaryList.Get(
					CType(.FromDateFilterDatePicker, DateTimePicker).Value,
					CType(.ToDateFilterDatePicker, DateTimePicker).Value,
					.AssetModelIDFilterComboBox.SelectedValue,
					.AssetTypeIDFilterComboBox.SelectedValue,
					.ConsignmentClientIDFilterComboBox.SelectedValue
					)
					If Not AssetStorage_SummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(AssetStorage_SummaryGrid_DATA.CacheItem, False, False)
					.AssetStorage_SummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

					Dim dt As DataTable = AssetStorage_SummaryGrid_DATA.CacheItem.Data

					dt.Columns.Add(New DataColumn(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					dt.Columns.Add(New DataColumn(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					'instead of clearing the data, add new data from web server
					If .AssetStorage_SummaryGrid.ErrorData IsNot Nothing Then
						Dim errorAffectedIDs As New List(Of String)
						For Each err_row As DataRow In .AssetStorage_SummaryGrid.ErrorData.Rows
							' Summary error rows are matched on StockCageStockLocationID rather
							' than SalesOrderLineID.
							Dim uid As Integer? = err_row.Field(Of Integer?)(Fields.AssetStorage_SummaryGrid_Columns.StockCageStockLocationID.ColumnName)
							If uid.HasValue Then
								'get the existing row
								Dim existing_row_s = From row As DataRow In dt.Rows.Cast(Of Object)() Select row Where row.Field(Of Integer?)(Fields.AssetStorage_SummaryGrid_Columns.StockCageStockLocationID.ColumnName) = uid
								If existing_row_s.Any Then
									'if it exists, replace with the error row
									dt.Rows(dt.Rows.IndexOf(existing_row_s(0))).ItemArray = err_row.ItemArray
								Else
									'if it no longer exists, add an description of the error to our log
									'AND do NOT add this error to the grid's error list
									Dim errorText As String = err_row.Field(Of String)(Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Same message format as the detail grid: key name, key value
									' and any text from a non-leading "*" onward.
									errorAffectedIDs.Add($"{Fields.AssetStorage_SummaryGrid_Columns.StockCageStockLocationID.ColumnName}: {uid}{Chr(13) & Chr(10)}{If((If(errorText.IndexOf("*"c) > 0, errorText.Substring(errorText.IndexOf("*"c)), Nothing) & vbCrLf), "")}")
								End If
							Else
								Dim new_row As DataRow = dt.NewRow
								new_row.ItemArray = err_row.ItemArray
								dt.Rows.InsertAt(new_row, 0)
							End If
						Next
						If errorAffectedIDs.Count > 0 Then
							MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorAffectedIDs.ToArray())}")
						End If
						' Same visibility rule as the detail grid: visible only if some error row
						' was replaced or inserted.
						If .AssetStorage_SummaryGrid.ErrorData.Rows.Count > errorAffectedIDs.Count Then
							Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
						Else
							Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
						End If
						.AssetStorage_SummaryGrid.IsDirty = True
					Else
						Fields.AssetStorage_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
						.AssetStorage_SummaryGrid.IsDirty = False
					End If
					.AssetStorage_SummaryGrid.ErrorData = Nothing
					.AssetStorage_SummaryGrid.RefreshGrid(dt)

					.AssetStorage_SummaryGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Unlike the grid refreshes, this method has no Catch. A ScreenDataException from a failed
		''' list fetch reaches the caller after the Finally restores event handling.
		''' </summary>
		Public Sub RefreshMainFilters()
			With _cfg.Fields
				' Events are suppressed while values are cleared and combo boxes are
				' re-initialised, so change handlers do not react to each intermediate value.
				WFSV.IsSuppressEvents = True
				Try
				' The filters are reset only before the screen is initialised. Later calls reload
				' the lists but keep the user's current selections in the controls.
				If Not _cfg.IsInitialised Then
					CType(.FromDateFilterDatePicker, DateTimePicker).Value = Nothing
					CType(.ToDateFilterDatePicker, DateTimePicker).Value = Nothing
					.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
					.AssetTypeIDFilterComboBox.SelectedValue = Nothing
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
				End If

				FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
				If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
				.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

				FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
				If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
				.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

				FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, Nothing, False)
				If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
				.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)

				Finally
				' Event suppression is lifted in Finally, so a failed fetch does not leave events
				' switched off.
				WFSV.IsSuppressEvents = False
				End Try
				' The check goes through _cfg.DataBinder and runs after event suppression ends. It
				' uses the filter values as they stand after the lists are reloaded.
				If _cfg.DataBinder.Filters_IsValid Then
					CType(.FilterPanelFilterButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
				Else
					CType(.FilterPanelFilterButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
			End With
		End Sub

		''' <summary>
		''' Requires both dates and a consignment client. Asset type and asset model may be left
		''' empty.
		''' </summary>
		Function Filters_IsValid() As Boolean
			With _cfg.Fields
				If Not CType(.FromDateFilterDatePicker, DateTimePicker).Value.HasValue Then Return False
				If Not CType(.ToDateFilterDatePicker, DateTimePicker).Value.HasValue Then Return False
				If Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return False
				' The remaining checks keep each date within its own picker's MinValue and
				' MaxValue range; the null checks are already settled by the HasValue tests above.
				If CType(.FromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.FromDateFilterDatePicker, DateTimePicker).Value < CType(.FromDateFilterDatePicker, DateTimePicker).MinValue Then Return False
				If CType(.FromDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.FromDateFilterDatePicker, DateTimePicker).Value > CType(.FromDateFilterDatePicker, DateTimePicker).MaxValue Then Return False
				If CType(.ToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.ToDateFilterDatePicker, DateTimePicker).Value < CType(.ToDateFilterDatePicker, DateTimePicker).MinValue Then Return False
				If CType(.ToDateFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.ToDateFilterDatePicker, DateTimePicker).Value > CType(.ToDateFilterDatePicker, DateTimePicker).MaxValue Then Return False

				Return True
			End With
		End Function

#End Region

#End Region

	End Class
End Namespace
