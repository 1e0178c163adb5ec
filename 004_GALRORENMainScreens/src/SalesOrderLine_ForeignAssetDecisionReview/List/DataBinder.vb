' Loads the data for a list screen of sales order lines and their foreign asset decisions, and
' binds it to the screen's filter panel and grid. RefreshMainFilters fills each filter list from
' the data layer and applies spawn parameters on first load. It also enables the filters that
' depend on another filter, and shows the filter button only when Filters_IsValid passes, which in
' turn needs Filters_IsSelected. Refresh_Grid queries with the current filter values, adds status
' columns and merges back any error rows still held by the grid. It sends every failure to the
' configuration's abort-and-close handling. State is shared through the configuration passed to
' the constructor and the Grid_DATA and FILTER_PANEL_DATA holders.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
Public Class DataBinder

    ''' <summary>
    ''' Screen configuration set once in the constructor; every method reaches the fields, spawn
    ''' parameters, initialisation state and abort flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    'IS DIRTY
    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' Flag of the binder itself, separate from the grid's own IsDirty that Refresh_Grid sets.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

	''' <summary>
	''' Fetches the rows matching the current filter values, rebuilds the grid from them and keeps
	''' error rows from an earlier save visible; any exception becomes an abort-and-close of the
	''' screen.
	''' </summary>
	Public Sub Refresh_Grid()

		With _cfg.Fields

			Try

				'Get Data
				Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.Get(
					.AssetModelIDFilterComboBox.SelectedValue,
					.AssetSerialNoFilterTextBox.Value,
					.AssetStatusIDFilterComboBox.SelectedValue,
					.AssetTypeIDFilterComboBox.SelectedValue,
					.ConsignmentClientIDFilterComboBox.SelectedValue,
					.ForeignAssetDecisionByUIDFilterComboBox.SelectedValue,
					.ForeignAssetDecisionDateFilterDatePicker.Value,
					.ForeignAssetDecisionIDFilterComboBox.SelectedValue,
					.IsLastForeignAssetDecisionFilterCheckBox.IsChecked.Value,
					.LocationIDFilterComboBox.SelectedValue,
					.ServiceContractIDFilterComboBox.SelectedValue)

				' A failed data-layer result is raised as ScreenDataException so the first Catch
				' below passes its message and parameter text to SetAbortAndClose.
				If Not Grid_DATA.CacheItem.Success Then
					Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
				End If

				' Set before RefreshGrid, but only takes effect when ApplyPermissionType runs at
				' the end.
				.Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

				Dim dt As DataTable = Grid_DATA.CacheItem.Data

				'Default values 
				dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' The five status columns must exist before error rows are merged, because each
				' error row's ItemArray is copied whole into rows of this table. New rows start
				' valid, not deleted, unchanged, with no error flag and empty error text.
				dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' ErrorData holds grid rows that carried errors before this refresh; each one is
				' matched to the new data by SalesOrderLineID.
				If Not .Grid.ErrorData Is Nothing Then

					Dim gridWarningRowCaptionList As New List(Of String)
					For Each row As DataRow In .Grid.ErrorData.Rows

						Dim id = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

						If id.HasValue Then

							' Linear search of the new table for each error row, so the cost grows
							' with error rows times fetched rows.
							Dim foundDataRow = dt.Rows.Cast(Of DataRow)().Where(Function(r) r.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = id).Select(Function(r) r)
							' A missing match adds a line to the warning message. A found match
							' has its values replaced by the whole error row, so the user's edits
							' and error text overwrite the freshly loaded values.
							If Not foundDataRow.Any() Then

								' The grid ROW is gone so show a message? 
								Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' For SalesOrderLineID 42, the entry is "SalesOrderLineID: 42", a
								' line break, then the error text from its first '*' onward.
								gridWarningRowCaptionList.Add("" & Fields.Grid_Columns.SalesOrderLineID.ColumnName & ": " & id & "" & vbCrLf & errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf)
							Else

								' The grid ROW is still visible so add in the error text only
								dt.Rows(dt.Rows.IndexOf(foundDataRow(0))).ItemArray = row.ItemArray

							End If

						Else

							' This row does not hold ID values, probably an error on a data row that was INSERTED into the model but the
							' database update failed. Grab row before model update
							Dim newR As DataRow = dt.NewRow()
							' Rows without an ID are added at the top of the grid so they stay
							' visible with their error text.
							newR.ItemArray = row.ItemArray
							dt.Rows.InsertAt(newR, 0)

						End If

					Next

					' One message lists all error rows that could not be placed back on the grid.
					If gridWarningRowCaptionList.Count > 0 Then

						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, gridWarningRowCaptionList.ToArray())}", False)

					End If

					' The error button shows read-only when at least one error row is back in the
					' grid. With 3 error rows and 3 not found, 3 > 3 fails and it is hidden; with
					' 1 not found, 3 > 1 and it shows.
					If .Grid.ErrorData.Rows.Count > gridWarningRowCaptionList.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					' Merged error rows are unsaved, so the grid is marked dirty.
					.Grid.IsDirty = True
				Else
					' No pending errors: the button is hidden and the freshly loaded grid is
					' clean.
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					.Grid.IsDirty = False
				End If

				' Cleared so the same errors are not merged again on the next refresh.
				.Grid.ErrorData = Nothing
				.Grid.RefreshGrid(dt, Nothing)

				.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As GALROREN.Common.Structures.ScreenDataException
				' Both Catch blocks set the abort flag, and Finally then raises the critical error
				' through MainForm; Finally also acts if the flag was already set before this
				' call.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

	''' <summary>
	''' Refills every filter list with events suppressed, so setting selections here does not
	''' trigger change handlers. The ScreenDataExceptions thrown below are not caught in this method
	''' and reach the caller.
	''' </summary>
	Public Sub RefreshMainFilters()
		With _cfg.Fields

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			' On first load every filter is cleared before the lists are loaded and spawn values
			' are applied.
			If Not _cfg.IsInitialised Then
				.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetDecisionIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetDecisionByUIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetDecisionDateFilterDatePicker.Value = Nothing
				.IsLastForeignAssetDecisionFilterCheckBox.IsChecked = False
				.AssetModelIDFilterComboBox.SelectedValue = Nothing
				.LocationIDFilterComboBox.SelectedValue = Nothing
				.ServiceContractIDFilterComboBox.SelectedValue = Nothing
				.AssetStatusIDFilterComboBox.SelectedValue = Nothing
				.AssetSerialNoFilterTextBox.Value = Nothing
			End If

			'Consignment Client.
			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)

			If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
			End If

			.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

			' Spawn values apply only on first load and only when the screen was opened with a
			' spawn call value; this pattern repeats for the filters below.
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				.ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
			End If

			'Asset Type.
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

			If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
			End If

			.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				.AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
			End If

			'Foreign Asset Decision
			FILTER_PANEL_DATA.ForeignAssetDecisionID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetDecision.Get()

			If Not FILTER_PANEL_DATA.ForeignAssetDecisionID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ForeignAssetDecisionID_CACHEITEM, False, False)
			End If

			.ForeignAssetDecisionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetDecisionID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ForeignAssetDecision.Fields.FOREIGNASSETDECISIONID, GALROREN.Common.DAL.Silos.ForeignAssetDecision.Fields.FOREIGNASSETDECISIONNAME)

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				.ForeignAssetDecisionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ForeignAssetDecisionID
			End If

			'Foreign Asset Decision By 
			FILTER_PANEL_DATA.ForeignAssetDecisionByUID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True, False)

			If Not FILTER_PANEL_DATA.ForeignAssetDecisionByUID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ForeignAssetDecisionByUID_CACHEITEM, False, False)
			End If

			.ForeignAssetDecisionByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetDecisionByUID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, GALROREN.Common.DAL.Silos.DBUser_SimpleList.Fields.USERINITIALS)

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				.ForeignAssetDecisionByUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ForeignAssetDecisionByUID
			End If

			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				.ForeignAssetDecisionDateFilterDatePicker.Value = _cfg.SpawnParameters.ForeignAssetDecisionDate
			End If

			' On first load the checkbox is unticked unless spawn parameters supply its state.
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.IsLastForeignAssetDecisionFilterCheckBox.IsChecked = False
				End If
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					.IsLastForeignAssetDecisionFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsLastForeignAssetDecision
				End If
			End If
			'Location.
			FILTER_PANEL_DATA.LocationID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Location.Get(Nothing)

			If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
			End If

			.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME)

			' On first load without spawn values, location takes the shared remembered LocationID.
			' The resulting selection is always written back to that shared value. With spawn
			' values, location is not set from them, so it stays cleared and Nothing is written
			' back.
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.LocationIDFilterComboBox.SelectedValue = GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID
				End If
				GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
			End If

			'Asset Status
			FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.Get(Nothing, False, False, False, True, False, False, False)

			If Not FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Success Then
				Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM, False, False)
			End If

			.AssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetStatus.Fields.ASSETSTATUSID, GALROREN.Common.DAL.Silos.AssetStatus.Fields.ASSETSTATUSNAME)

			'Model
			If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
				' The model list loads only for a selected asset type, so the model filter depends
				' on the asset type chosen above.
				FILTER_PANEL_DATA.AssetModelID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)

				If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
					Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
				End If

				.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

				If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
					.AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
				End If
				.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
			Else
				.AssetModelIDFilterComboBox.SelectedValue = Nothing
				' With no asset type, the model selection is cleared and the filter is made
				' read-only.
				.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
			End If

			'Service Contract
			If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
				' Service contracts are limited to the selected consignment client; with no
				' client, the filter is cleared and made read-only.
				FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(.ConsignmentClientIDFilterComboBox.SelectedValue, Nothing, Nothing, Nothing, False, False, False, False)

				If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
					Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
				End If

				.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

				.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
			Else
				.ServiceContractIDFilterComboBox.SelectedValue = Nothing
				.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
			End If

			' Events are turned back on before validation so the button state below reflects the
			' final selections.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' The filter button is hidden whenever the filters are invalid, which stops a search
			' with no filter or an out-of-range date.
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
			End If

		End With
	End Sub

	''' <summary>
	''' Returns False for a decision date outside the picker's bounds or when no filter is set. An
	''' unset date compares as Nothing, which If treats as False, so it passes both checks.
	''' </summary>
	Public Function Filters_IsValid() As Boolean

		With _cfg.Fields

			'Invalid date?
			If .ForeignAssetDecisionDateFilterDatePicker.Value < .ForeignAssetDecisionDateFilterDatePicker.MinValue Then
				Return False
			End If
			If .ForeignAssetDecisionDateFilterDatePicker.Value > .ForeignAssetDecisionDateFilterDatePicker.MaxValue Then
				Return False
			End If

			If Not Filters_IsSelected() Then
				Return False
			End If

		End With

		Return True

	End Function

	''' <summary>
	''' Clears the validation label first, so a stale message disappears as soon as any filter is
	''' set. It returns True at the first filter with a value; the order of the checks does not
	''' change the result.
	''' </summary>
	Public Function Filters_IsSelected() As Boolean

		With _cfg.Fields

			.Filter_ValidationLabel.Caption = ""

			'Client.
			If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Asset Type.
			If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Decision.
			If .ForeignAssetDecisionIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Decision By.
			If .ForeignAssetDecisionByUIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Decision Date.
			If .ForeignAssetDecisionDateFilterDatePicker.Value.HasValue Then Return True

			'Last Decision.
			If .IsLastForeignAssetDecisionFilterCheckBox.IsChecked Then Return True

			'Model.
			If .AssetModelIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Location.
			If .LocationIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Service Contract.
			If .ServiceContractIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Asset Status.
			If .AssetStatusIDFilterComboBox.SelectedValue.HasValue Then Return True

			'Asset Serial No.
			If Not .AssetSerialNoFilterTextBox.Value Is Nothing Then
				' The serial number counts as selected whenever its Value is not Nothing.
				Return True
			End If

			'No filter selected, inform the user
			.Filter_ValidationLabel.Caption = "Please select at least one filter"
			' Reached only when all eleven filters are unset; the label message is left showing
			' for the user.
			Return False

		End With

	End Function

End Class
End Namespace
