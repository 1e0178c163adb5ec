Option Explicit On
Option Infer Off

Namespace ClientInvoice.List
''' <summary>
''' Binds the client invoice list grid and its filter panel, using the screen configuration passed
''' in.
''' </summary>
Public Class DataBinder

#Region " Variables "
	Private ReadOnly _cfg As Configuration
#End Region


#Region " Properties "

	Public Property [IsDirty] As Boolean = False


#End Region


#Region " Constructor and initialisation "

	Public Sub New(ByVal configuration As Configuration)
		_cfg = configuration
	End Sub

#End Region


	''' <summary>
	''' Reloads the grid from the current filter values and merges in any error rows left from a
	''' failed save. Any failure aborts and closes the screen.
	''' </summary>
	Public Sub Refresh_Grid()
		Dim screenFields As Fields = _cfg.Fields
		Try
			Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.ClientInvoice_List.Get(
				screenFields.InvoiceDateFromFilterDatePicker.Value,
				screenFields.InvoiceDateToFilterDatePicker.Value,
				screenFields.StatementDateFromFilterDatePicker.Value,
				screenFields.StatementDateToFilterDatePicker.Value,
				screenFields.ClientIDFilterComboBox.SelectedValue,
				screenFields.ClientInvoiceGroupIDFilterComboBox.SelectedValue,
				screenFields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue,
				screenFields.InvoiceTypeIDFilterComboBox.SelectedValue,
				screenFields.SalesOrderID,
				screenFields.InvoiceRefFilterTextBox.Value,
				screenFields.FilterInvoiceStatusIDFilterComboBox.SelectedValue
			)
			If Not Grid_DATA.CacheItem.Success Then
				Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
			End If

			' This runtime permission only takes effect at ApplyPermissionType, which runs after
			' the grid has been rebound.
			screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data
			' The flag columns are appended after the fetched columns and in this order, so that
			' error rows copied by ItemArray further down line up with them. Every fetched row
			' starts as valid, not deleted, unchanged and without error.
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			If screenFields.Grid.ErrorData IsNot Nothing Then

				'---------------------------------------------------------------------------------------------------------------
				'If we have error status records for this grid then we need to add the images to the cached grid_data and then
				'rebind the grid to apply the error images. However, errors could be related to rows that no longer exist 
				'(this may be due to the update happening via trickle or another colleague) and, if this is the case, the
				'image will not apply and this could leave the user wondering what has happened. For this reason we must check
				'that related error rows actually do exist in the current data.
				'If they do not then we need to crete a notified list and then warn the user later.
				'---------------------------------------------------------------------------------------------------------------

				Dim unrelatedrows As List(Of String) = New List(Of String)

				For Each errordatarow As DataRow In screenFields.Grid.ErrorData.Rows
					' A null ClientInvoiceID marks a row that failed to insert and has no grid row
					' to merge into.
					Dim clientinvoiceid As Integer? = errordatarow.Field(Of Integer?)(Fields.Grid_Columns.ClientInvoiceID.ColumnName)
					If clientinvoiceid.HasValue Then

						' Rows whose ClientInvoiceID is null compare as Nothing and are never
						' matched, so rows added below for failed inserts can never be the target
						' of another error row.
						Dim related As IEnumerable(Of DataRow) = (From row As DataRow In CType(gridData.Rows, IEnumerable) Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientInvoiceID.ColumnName) = clientinvoiceid Select row)

						If Not related.Any Then
							' The warning lists the invoice id together with the error text from
							' its first "*" onward.
							Dim errortext As String = errordatarow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							unrelatedrows.Add(
								$"{Fields.Grid_Columns.ClientInvoiceID.ColumnName}: {clientinvoiceid}{vbCrLf}{If(errortext IsNot Nothing AndAlso errortext.IndexOf("*"c) >= 0, errortext.Substring(errortext.IndexOf("*"c)) & vbCrLf, "")}")
						Else


							'---------------------------------------------------------------------------------------------------------------
							'For each of the related rows we must replace the data through, and include ALL FIELDS, including the
							'error fields. We know already, that the full records are columns 0 through 14, but they may change in
							'the future if we add more columns to the underlying table (though this is unlikely) and so its better
							'to use the column collection index of the underlying data table (after adding the flag columns) to
							'determine the end index, ie up to the index of the flagerror column.
							'---------------------------------------------------------------------------------------------------------------
							Dim relatedRow As DataRow = related(0)
							Dim rowIndex As Integer = gridData.Rows.IndexOf(relatedRow)
							' ItemArray is copied by position, so the error row's columns must
							' match gridData's in count and order, including the five flag columns
							' added above; only the first grid row with this ClientInvoiceID takes
							' the error values.
							gridData.Rows(rowIndex).ItemArray = errordatarow.ItemArray

						End If

					Else

						'---------------------------------------------------------------------------------------------------------------
						'If there is no Primary Key on the row data (this was an insert that failed for whatever reason), then we must
						'create a new data row, and add it to the grid data to display it along with the error details.
						'---------------------------------------------------------------------------------------------------------------
						Dim newrow As DataRow = gridData.NewRow
						newrow.ItemArray = errordatarow.ItemArray
						' Failed inserts go to the top of the grid. Each one is inserted at index
						' 0, so error rows A then B end up displayed as B then A.
						gridData.Rows.InsertAt(newrow, 0)

					End If
				Next

				If unrelatedrows.Count > 0 Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, unrelatedrows.ToArray)}")
				End If

				' The button stays usable while at least one error row was placed on the grid. For
				' example, 3 error rows with 1 unrelated leaves 2 shown, so it is ReadOnly; 2
				' error rows with 2 unrelated leaves none, so it is Disabled. Error rows without
				' an id always count as shown.
				If screenFields.Grid.ErrorData.Rows.Count > unrelatedrows.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				End If

				' The grid is marked dirty whenever error data was present, even if every error
				' row was unrelated.
				screenFields.Grid.IsDirty = True

			Else

				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				screenFields.Grid.IsDirty = False

			End If

			' Error data is cleared after it has been merged, so the next refresh neither
			' re-applies these errors nor repeats the warning.
			screenFields.Grid.ErrorData = Nothing
			screenFields.Grid.RefreshGrid(gridData)
			screenFields.Grid.ControlPermissions.ApplyPermissionType()

		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			' This runs whether the abort flag was set by one of the catches above or was already
			' set, so a critical error always ends in ScreenCriticalError.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Loads every filter combo and resets the filters on first load, and fills in spawn values
	''' where the screen was opened with them. A failed lookup throws ScreenDataException to the
	''' caller.
	''' </summary>
	Public Sub RefreshMainFilters()

		Dim screenFields As Fields = _cfg.Fields
		' Events stay suppressed while the filter values below are assigned, and are only
		' re-enabled before the filter button state is worked out.
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

		'--------------------------------------------------------------------------------------
		'Ensure that the Filters are reset
		'--------------------------------------------------------------------------------------
		If Not _cfg.IsInitialised Then
			screenFields.InvoiceRefFilterTextBox.Value = Nothing
			screenFields.ClientIDFilterComboBox.SelectedValue = Nothing
			screenFields.InvoiceTypeIDFilterComboBox.SelectedValue = Nothing
			screenFields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing
			screenFields.SalesOrderID = Nothing
			screenFields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
			screenFields.FilterInvoiceStatusIDFilterComboBox.SelectedValue = Nothing
			screenFields.StatementDateFromFilterDatePicker.Value = Nothing
			screenFields.StatementDateToFilterDatePicker.Value = Nothing
			screenFields.InvoiceDateFromFilterDatePicker.Value = Nothing
			screenFields.InvoiceDateToFilterDatePicker.Value = Nothing
		End If

		'--------------------------------------------------------------------------------------
		'Client ID: This is where we take care of the MainPanel which contains combo lists based
		'on the main data filters these must be populated, and the saved view applied where it
		'is set to include the filter. However, the saved view data may include filter Ids which
		'no longer refer to a row. In such a case we must reset the value to the default. In the
		'case of combo list filters the defaults are either All, or a specific value. Therefore
		'Nothing or -2 set to the filter controls. 
		'--------------------------------------------------------------------------------------
		FILTER_PANEL_DATA.ClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get()
		If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then
			Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
		End If
		screenFields.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
		' Spawn values are applied only on first load, and only after Initialize has given the
		' combo its list.
		If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
			screenFields.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
		End If

		'--------------------------------------------------------------------------------------
		'Invoice Type ID Filter: this is populated with data which includes all invoice types
		'--------------------------------------------------------------------------------------
		FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.InvoiceType.Get(False, True)
		If Not FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM.Success Then
			Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM)
		End If
		screenFields.InvoiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM.Data, Common.DAL.Silos.InvoiceType.Fields.INVOICETYPEID, Common.DAL.Silos.InvoiceType.Fields.INVOICETYPENAME)

		'--------------------------------------------------------------------------------------
		'Client Invoice GroupType ID Filter
		'--------------------------------------------------------------------------------------
		FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get
		If Not FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM.Success Then
			Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM)
		End If
		screenFields.ClientInvoiceGroupTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM.Data, Common.DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID, Common.DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME)

		'--------------------------------------------------------------------------------------
		'Filter Invoice Status ID Filter
		'--------------------------------------------------------------------------------------
		FILTER_PANEL_DATA.FilterInvoiceStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.ClientInvoiceStatus.Get(False, False)
		If Not FILTER_PANEL_DATA.FilterInvoiceStatusID_CACHEITEM.Success Then
			Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterInvoiceStatusID_CACHEITEM)
		End If
		screenFields.FilterInvoiceStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterInvoiceStatusID_CACHEITEM.Data, Common.DAL.Silos.ClientInvoiceStatus.Fields.INVOICESTATUSID, Common.DAL.Silos.ClientInvoiceStatus.Fields.INVOICESTATUSNAME)

		'--------------------------------------------------------------------------------------
		'An initial setting for Invoice Status, as view data is not used in this instance and there
		'are no parent spawn values to send
		'--------------------------------------------------------------------------------------
		If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.FilterInvoiceStatusIDFilterComboBox.SelectedValue = -2

		'--------------------------------------------------------------------------------------
		'Sales Order ID Filter control: Only populate the dialog if a client ID has been chosen
		'and disable the button otherwise. 
		'--------------------------------------------------------------------------------------
		If screenFields.ClientIDFilterComboBox.SelectedValue.HasValue Then
			screenFields.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
		Else
			screenFields.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		End If

		'--------------------------------------------------------------------------------------
		'Client Invoice Group ID Filter: this is populated with data which includes only the
		'invoicable group ids for the currently selected client id and is reloaded whenever a
		'new client id can be re/selected or blank can be set.
		'--------------------------------------------------------------------------------------
		If screenFields.ClientIDFilterComboBox.SelectedValue.HasValue Then
			' The group list depends on the selected client, so it must be loaded after the client
			' value, including any spawn value, has been set.
			FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(screenFields.ClientIDFilterComboBox.SelectedValue)
			If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)
			End If
			screenFields.ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				screenFields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientInvoiceGroupID
			End If
			screenFields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
		Else
			' With no client selected the group filter is cleared and made read-only, so a group
			' from an earlier client cannot remain selected.
			screenFields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
			screenFields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		End If

		' This must run after the client and group filters are set, because it reads SalesOrderID,
		' which may have been reset above.
		SalesOrderIDFilterSelector_SetDisplayValue()

		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

		' This is evaluated after events are re-enabled; an invalid date range disables the filter
		' button rather than clearing the value.
		If _cfg.DataBinder.Filters_IsValid Then
			screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
		Else
			screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
		End If

		screenFields = Nothing

	End Sub

	''' <summary>
	''' An empty date is always valid. Each picker is checked only against its own MinValue and
	''' MaxValue, so a From date later than its To date is not rejected here.
	''' </summary>
	Public Function Filters_IsValid() As Boolean

		Dim screenFields As Fields = _cfg.Fields

		If screenFields.StatementDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.StatementDateFromFilterDatePicker.Value < screenFields.StatementDateFromFilterDatePicker.MinValue Then Return False
		If screenFields.StatementDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.StatementDateFromFilterDatePicker.Value > screenFields.StatementDateFromFilterDatePicker.MaxValue Then Return False

		If screenFields.StatementDateToFilterDatePicker.Value.HasValue AndAlso screenFields.StatementDateToFilterDatePicker.Value < screenFields.StatementDateToFilterDatePicker.MinValue Then Return False
		If screenFields.StatementDateToFilterDatePicker.Value.HasValue AndAlso screenFields.StatementDateToFilterDatePicker.Value > screenFields.StatementDateToFilterDatePicker.MaxValue Then Return False

		If screenFields.InvoiceDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.InvoiceDateFromFilterDatePicker.Value < screenFields.InvoiceDateFromFilterDatePicker.MinValue Then Return False
		If screenFields.InvoiceDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.InvoiceDateFromFilterDatePicker.Value > screenFields.InvoiceDateFromFilterDatePicker.MaxValue Then Return False

		If screenFields.InvoiceDateToFilterDatePicker.Value.HasValue AndAlso screenFields.InvoiceDateToFilterDatePicker.Value < screenFields.InvoiceDateToFilterDatePicker.MinValue Then Return False
		If screenFields.InvoiceDateToFilterDatePicker.Value.HasValue AndAlso screenFields.InvoiceDateToFilterDatePicker.Value > screenFields.InvoiceDateToFilterDatePicker.MaxValue Then Return False

		Return True

	End Function

	Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
		Dim screenFields As Fields = _cfg.Fields
		If screenFields.SalesOrderID.HasValue Then
			' The lookup is by sales order id alone. If no row comes back the display is cleared,
			' and otherwise the first row's full name is shown.
			Dim WeekCACHEITEM As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, screenFields.SalesOrderID)
			If Not WeekCACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(WeekCACHEITEM)
			End If
			If Not WeekCACHEITEM.IsEmpty Then
				screenFields.SalesOrderIDFilterSelector.Value = WeekCACHEITEM.Data.Rows(0).Field(Of String)(Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
			Else
				screenFields.SalesOrderIDFilterSelector.Value = Nothing
			End If
		Else
			screenFields.SalesOrderIDFilterSelector.Value = Nothing
		End If

		screenFields = Nothing

	End Sub

End Class
End Namespace
