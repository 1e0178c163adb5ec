Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports GALROREN.Common.UserData

Namespace ClientPriceReview.List
	''' <summary>
	''' Loads filter lists and grid data for the client price review list and merges rows from an
	''' earlier failed save back into the grid.
	''' </summary>
	Public Class DataBinder

#Region "DataBinder variables and properties"

		Private ReadOnly _cfg As Configuration

#Region "Changes pending"

		''' <summary>
		'''   If the Grid or Data on any Panels has been changed then this variable is set to True to enable the Save Button.
		'''   Ensure Defaults to false when nothing to Save
		''' </summary>
		''' <value>True if a Save is required, otherwise False.</value>
		Public Property IsDirty As Boolean = False

#End Region

#End Region

#Region "Constructors"

		''' <summary>
		'''   DataBinder Constructor. The Configuration Class is passed and saved internally so any property or method of that
		'''   class can be accessed. Perform any initialisation here.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

		End Sub

#End Region

#Region "Refresh Grid"

		''' <summary>
		'''   Re-query the Data, optionally merge validation messages and refresh the Grid control.
		''' </summary>
		Public Sub Refresh_Grid()
			With _cfg.Fields
				Try
					'Get data for the Grid
					Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_List.Get(
						CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value,
						CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value,
						CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value,
						CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value,
						.ClientIDFilterComboBox.SelectedValue)

					'Check for any errors in the returned data
					If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

					'Show user write button now because Refresh() sets it to false
					.Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.ReadWrite

					Dim tmpDt As DataTable = Grid_DATA.CacheItem.Data

					'Add Blank columns to data
					tmpDt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					' These columns must be added before the ErrorData merge below, because whole
					' ItemArrays are copied between the two tables. Each DefaultValue also fills
					' the rows already loaded.
					tmpDt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tmpDt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tmpDt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tmpDt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					'Update and/or Insert ErrorData rows into Data rows.
					If .Grid.ErrorData IsNot Nothing Then
						Dim errorRows As New List(Of String)
						For Each errorRow As DataRow In .Grid.ErrorData.Rows
							' A null ID marks an added row. Any value marks an existing row to
							' match by ID.
							Dim errorID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceReviewID.ColumnName)
							If errorID.HasValue Then
								'Update Grid Row with the values saved in ErrorData.
								Dim rows = From row As DataRow In tmpDt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceReviewID.ColumnName) = errorID Select row
								If rows.Any Then
									' The whole row is replaced by position, so ErrorData must
									' have the same columns in the same order as tmpDt, including
									' the added ones. Only the first row with a matching ID is
									' used.
									tmpDt.Rows(tmpDt.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
								Else
									'Row may have changed since error! Inform user.
									Dim em = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' The error text must not be null and must contain '*'. Only
									' the text from the first '*' onward is shown.
									errorRows.Add($"{Fields.Grid_Columns.ClientPriceReviewID.ColumnName}: {errorID}{vbCrLf}{em.Substring(em.IndexOf("*"c))}{vbCrLf}")
								End If
							Else
								'Insert new Grid Row because it was Added from ErrorData.
								Dim newRow = tmpDt.NewRow
								newRow.ItemArray = errorRow.ItemArray
								' A row with no ID was added by the user and never saved. It goes
								' to the top so its error is visible.
								tmpDt.Rows.InsertAt(newRow, 0)
							End If
						Next
						If errorRows.Count > 0 Then
							WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}", False)
						End If
						'Reset Grid Error button status
						If .Grid.ErrorData.Rows.Count > errorRows.Count Then
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
						End If
						'Cause Main Screen Buttons to change
						.Grid.IsDirty = True
					Else
						'Reset Grid Error button status
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
						'Cause Main Screen Buttons to change
						.Grid.IsDirty = False
					End If
					' Cleared so that a later refresh does not merge the same errors again.
					.Grid.ErrorData = Nothing

					'Refresh Grid
					.Grid.RefreshGrid(tmpDt, Nothing)
					'Make Rows Read or Write
					.Grid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

				Finally
					' This runs after either catch and on success, but only acts once an abort has
					' been set.
					If _cfg.IsAbortAndClose Then
						'Unexpected Error occurred!
						MainForm.ScreenCriticalError(_cfg)
					End If

				End Try
			End With

		End Sub

#End Region

		''' <summary>
		'''   Read the Filter data from the DAL and initialize the controls.
		''' </summary>
		Public Sub RefreshMainFilters()

			With _cfg.Fields
				'Avoid triggering Change Events when initialising Filters. 
				WFSV.IsSuppressEvents = True
				Try

				' Filters are blanked only on first load. Later refreshes keep whatever the user
				' chose.
				If Not _cfg.IsInitialised Then
					'Avoid You must execute the query before calling the result related methods [InvalidOperationException] error.
					.ClientIDFilterComboBox.SelectedValue = Nothing
					CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
					CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
					CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
					CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
				End If

				FILTER_PANEL_DATA.ClientID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
				If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)
				.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

				' This must follow Initialize so that the spawned client ID exists in the list. It
				' applies only on first load, so later refreshes do not overwrite the user's
				' choice.
				If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
					.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
				End If

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				'Set 'Filtered' status of the Filter Button
				If _cfg.DataBinder.Filters_IsValid Then
					' The filter button shows only when every date filter is inside its own
					' limits.
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadWrite
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
				End If

			End With

		End Sub

		''' <summary>
		'''   Validate the current Filter Values
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			' Each picker is checked only against its own MinValue and MaxValue. A from date later
			' than its to date still passes.
			With _cfg.Fields

				'Check Filter details are in range.
				If CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then Return False
				If CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.PriceReviewFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then Return False
				If CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then Return False
				If CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.PriceReviewToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then Return False
				If CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then Return False
				If CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.NextPriceReviewDueFromDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then Return False
				If CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then Return False
				If CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.NextPriceReviewDueToDateFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then Return False

			End With

			' All eight bound checks passed.
			Return True

		End Function

	End Class

End Namespace
