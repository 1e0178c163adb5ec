' Loads and binds the data for a destruction certificate list screen, working through a shared
' configuration object. Refresh_Grid fetches rows using the current filter values and adds
' bookkeeping columns. It then merges any error rows held on the grid back into the fresh data,
' rebinds the grid and reapplies permissions. RefreshMainFilters fills the status, client and
' asset type combo boxes while events are suppressed. It also enables the filter button only when
' Filters_IsValid accepts the filter values.
Namespace DestructionCertificate.List

	Public Class DataBinder

		''' <summary>
		''' Supplies the filter and grid controls, the initialisation state and the abort handling
		''' that all three methods use.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Refresh the Grid.
		''' </summary>
		Public Sub Refresh_Grid()
			With _cfg.Fields

				Try
					' Filter values are passed positionally in this order, and the result is
					' cached in Grid_DATA.CacheItem, which must report Success before its Data is
					' used.
					Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.DestructionCertificate_List.Get(.DBSearchTextFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .DestroyedDateFromFilterDatePicker.Value, .DestroyedDateToFilterDatePicker.Value, .DestructionCertificateStatusIDFilterComboBox.SelectedValue, .SalesOrderNoFilterTextBox.Value)
					If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Optional

					Dim returnedData As DataTable = Grid_DATA.CacheItem.Data
					' These five client-side columns make fetched rows start valid, not deleted,
					' unchanged and error-free with empty error text. Merged error rows overwrite
					' them through ItemArray, which relies on both tables sharing the same column
					' layout.
					returnedData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					returnedData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					returnedData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					returnedData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					returnedData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					If .Grid.ErrorData IsNot Nothing Then
						Dim unresolvableErrors As New List(Of String)
						For Each errorDR As DataRow In .Grid.ErrorData.Rows
							' Error rows with a certificate ID are matched against the freshly
							' fetched rows. Those without one are inserted as new rows.
							Dim errorID As Integer? = errorDR.Field(Of Integer?)(Fields.Grid_Columns.DestructionCertificateID.ColumnName)
							If errorID.HasValue Then
								' Scans every fetched row for each error row, and only the first
								' match is used.
								Dim matchedRows = returnedData.Rows.Cast(Of Object).Select(Function(row As Object) CType(row, DataRow)).Where(Function(row As DataRow) row.Field(Of Integer?)(Fields.Grid_Columns.DestructionCertificateID.ColumnName) = errorID).Select(Function(row As DataRow) row)
								If Not matchedRows.Any Then
									' Failed to locate the row on the grid
									Dim errorText As String = errorDR.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' For ID 42 with error text "Save failed *Name required", this
									' adds the ID column name, ": 42", a line break, then "*Name
									' required" and another line break. Text without an asterisk
									' contributes only the ID line.
									unresolvableErrors.Add($"{Fields.Grid_Columns.DestructionCertificateID.ColumnName}: {errorID}{vbCrLf}{If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' Located the row on the grid. Update it.
									returnedData.Rows(returnedData.Rows.IndexOf(matchedRows(0))).ItemArray = errorDR.ItemArray
								End If
							Else
								' We've got a new row
								Dim newRow = returnedData.NewRow
								newRow.ItemArray = errorDR.ItemArray
								' Inserting at index 0 puts new rows first, so several new error
								' rows end up in reverse order of ErrorData.
								returnedData.Rows.InsertAt(newRow, 0)
							End If

						Next

						If unresolvableErrors.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" +
								$"Rows affected:{vbCrLf}{vbCrLf}" +
								String.Join(vbCrLf, unresolvableErrors.ToArray))
						End If

						' Subtracting the unresolvable errors gives the rows actually shown. For
						' example, 3 error rows with 1 unresolvable leaves 2 on the grid, so the
						' error button becomes Mandatory. If all 3 are unresolvable, it becomes
						' ReadOnly.
						If .Grid.ErrorData.Rows.Count > unresolvableErrors.Count Then
							' There are errors on the grid
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Mandatory
						Else
							' There are no errors on the grid. This must be part of a resolution.
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
						End If

						' The grid is marked dirty because the merged rows carry values that
						' differ from the fetched data.
						.Grid.IsDirty = True
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
						.Grid.IsDirty = False
					End If
					' Clearing ErrorData after the merge stops the next refresh from applying the
					' same errors again.
					.Grid.ErrorData = Nothing
					.Grid.RefreshGrid(returnedData, Nothing)
					.Grid.ControlPermissions.ApplyPermissionType()

					Return

				Catch ex As Common.Structures.ScreenDataException
					' Passes the data layer's message, parameter text and user message along, so
					' the abort carries the failed request's details.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
					Return

				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
					Return

				Finally
					' Runs after every path, including success, and escalates to a critical screen
					' error only when the abort flag is set.
					If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
				End Try

			End With
		End Sub

		''' <summary>
		''' Get data to attach for dynamic filters and attach
		''' </summary>
		Public Sub RefreshMainFilters()
			With _cfg.Fields

				' Suppresses events while controls are reset and combo boxes repopulated, so these
				' programmatic changes do not fire handlers. Suppression is lifted once all three
				' lists are loaded.
				WFSV.IsSuppressEvents = True

				' Filters are cleared only before the screen is initialised, so later refreshes
				' keep the user's choices.
				If Not _cfg.IsInitialised Then
					.DBSearchTextFilterTextBox.Value = Nothing
					.DestructionCertificateStatusIDFilterComboBox.SelectedValue = Nothing
					.DestroyedDateFromFilterDatePicker.Value = Nothing
					.DestroyedDateToFilterDatePicker.Value = Nothing
					.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
					.AssetTypeIDFilterComboBox.SelectedValue = Nothing
					.SalesOrderNoFilterTextBox.Value = Nothing
				End If

				Filter_Panel_Data.DestructionCertificateStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.DestructionCertificateStatus.Get
				If Not Filter_Panel_Data.DestructionCertificateStatusID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(Filter_Panel_Data.DestructionCertificateStatusID_CACHEITEM)
				.DestructionCertificateStatusIDFilterComboBox.Initialize(Filter_Panel_Data.DestructionCertificateStatusID_CACHEITEM.Data, Common.DAL.Silos.DestructionCertificateStatus.Fields.DESTRUCTIONCERTIFICATESTATUSID, Common.DAL.Silos.DestructionCertificateStatus.Fields.DESTRUCTIONCERTIFICATESTATUSNAME)
				If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
					' Preselects status value 1 on the first load, unless the screen was opened
					' with a spawn call value.
					.DestructionCertificateStatusIDFilterComboBox.SelectedValue = 1
				End If

				Filter_Panel_Data.ConsignmentClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
				If Not Filter_Panel_Data.ConsignmentClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(Filter_Panel_Data.ConsignmentClientID_CACHEITEM)
				.ConsignmentClientIDFilterComboBox.Initialize(Filter_Panel_Data.ConsignmentClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

				Filter_Panel_Data.AssetTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get
				If Not Filter_Panel_Data.AssetTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(Filter_Panel_Data.AssetTypeID_CACHEITEM)
				.AssetTypeIDFilterComboBox.Initialize(Filter_Panel_Data.AssetTypeID_CACHEITEM.Data, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

				WFSV.IsSuppressEvents = False

				' The filter button stays usable only while every filter value is within its
				' control's range.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If

			End With

		End Sub

		''' <summary>
		''' Validate the filter controls
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			' Returns False at the first value outside its control's MinValue..MaxValue. The date
			' checks run before the sales order check.
			With _cfg.Fields

				' Destroyed Date From Filter
				If .DestroyedDateFromFilterDatePicker.Value < .DestroyedDateFromFilterDatePicker.MinValue OrElse
						.DestroyedDateFromFilterDatePicker.Value > .DestroyedDateFromFilterDatePicker.MaxValue Then
					Return False
				End If

				' Destroyed Date To Filter
				If .DestroyedDateToFilterDatePicker.Value < .DestroyedDateToFilterDatePicker.MinValue OrElse
						.DestroyedDateToFilterDatePicker.Value > .DestroyedDateToFilterDatePicker.MaxValue Then
					Return False
				End If

				' Sales Order No
				If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
					Return False
				' The sales order number is range-checked only when it is not Nothing, so an empty
				' box passes.
				ElseIf .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
					Return False
				End If

				Return True

			End With
		End Function

	End Class

End Namespace
