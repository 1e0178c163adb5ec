' Loads and binds a list screen of pending foreign-asset breakdown rows for sales order lines, and
' fills its filter panel. Refresh_Grid queries rows with the current filter values and adds
' client-side status columns. It then merges any error rows the grid kept from an earlier save
' back in before rebinding. RefreshMainFilters fills the lookup combo boxes, applies first-load
' defaults and enables the sales order selector and filter button only when a consignment client
' is chosen. All state comes through the shared Configuration's Fields, and a failed data call
' raises ScreenDataException.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrderLine_ForeignAssetPendingBreakdown.List.Configuration
Imports GALROREN.Common.DAL.Framework

Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List

Public Class DataBinder


#Region "Members"

  ''' <summary>
  ''' Shared screen configuration that supplies the fields, spawn parameters, initialisation flag
  ''' and abort-and-close state used by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

#End Region
#Region "Constructors"

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region
#Region "Populate Controls"

	Public Sub Refresh_Grid()
		With _cfg.Fields
			Try
				' The sales order filter comes from the Fields property rather than from a
				' control, because the selector only displays a name for it.
				Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.Get(.AssetSerialNoFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .SalesOrderID, .ForeignAssetStatusIDFilterComboBox.SelectedValue)
				' A failed result becomes a ScreenDataException so that the first Catch below can
				' pass on its parameter and user message.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
				.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
				Dim newTable = Grid_DATA.CacheItem.Data
				' These status columns are added before error rows are copied in, because
				' ItemArray assignment needs a column for every value in the copied error row.
				newTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				newTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				newTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				newTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				newTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				' ErrorData holds rows left over from an earlier failed save; they replace or join
				' the freshly loaded rows.
				If Not .Grid.ErrorData Is Nothing Then
					Dim remainders As New List(Of String)
					For Each errorRow As DataRow In .Grid.ErrorData.Rows
						Dim SalesOrderLineID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
						' A row with no SalesOrderLineID has never been saved, so nothing can
						' match it; it is inserted at the top of the grid.
						If SalesOrderLineID Is Nothing Then
							Dim ip = newTable.NewRow
							ip.ItemArray = errorRow.ItemArray
							newTable.Rows.InsertAt(ip, 0)
						Else
							Dim matchingRows = From row As DataRow In newTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = SalesOrderLineID Select row
							If Not matchingRows.Any Then
								Dim message = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the error text from its first "*" onward is shown, under
								' the row's ID.
								remainders.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {SalesOrderLineID}{vbCrLf}{message.Substring(message.IndexOf("*"c))}{vbCrLf & ""}")
							Else
								' The whole matched row is overwritten with the error row's
								' values, so the user's unsaved edits and error flags reappear.
								newTable.Rows(newTable.Rows.IndexOf(matchingRows.ElementAtOrDefault(0))).ItemArray = errorRow.ItemArray
							End If
						End If
					Next
					' For example, with three error rows of which one refers to a deleted line,
					' one entry is listed here and the other two go to the grid.
					If remainders.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, remainders.ToArray())}", False)
					' Rows with a null ID never add to remainders, so they always count as shown.
					' For example, 3 error rows with 1 remainder gives 3 > 1, and the error button
					' stays available; 2 rows that both have remainders gives 2 > 2, which is
					' false, so the button is hidden.
					If .Grid.ErrorData.Rows.Count > remainders.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Future
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
					End If
					' Merged error rows are still unsaved, so the grid is marked dirty; a plain
					' reload is marked clean.
					.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
					.Grid.IsDirty = False
				End If
				' ErrorData is cleared so the next refresh loads clean data instead of merging the
				' same errors again.
				.Grid.ErrorData = Nothing
				.Grid.RefreshGrid(newTable, Nothing)
				' Permissions are applied after rebinding so the column permission set above is
				' applied to the new grid.
				.Grid.ControlPermissions.ApplyPermissionType()
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetPendingBreakdown\SalesOrderLine_ForeignAssetPendingBreakdown.List\DataBinder.vb", "Refresh_Grid")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetPendingBreakdown\SalesOrderLine_ForeignAssetPendingBreakdown.List\DataBinder.vb", "Refresh_Grid")
			Finally
				' This also runs after a successful load, but it acts only when one of the Catch
				' blocks has set the abort state.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End With
	End Sub

	''' <summary>
	''' There is no Try here, so a failed lookup raises ScreenDataException to the caller.
	''' </summary>
	Public Sub RefreshMainFilters()
		With _cfg.Fields
			' Events are suppressed so that setting combo values and selections does not trigger
			' change handlers part way through.
			Settings.WFSV.IsSuppressEvents = True
			' On the first load only, every filter is cleared so that spawn values or remembered
			' defaults decide the starting state.
			If Not _cfg.IsInitialised Then
				.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetStatusIDFilterComboBox.SelectedValue = Nothing
				.SalesOrderID = Nothing
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.AssetSerialNoFilterTextBox.Value = Nothing
				.LocationIDFilterComboBox.SelectedValue = Nothing
			End If
			' -------------------------
			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
			If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
			.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
			' -------------------------
			FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM = APSV.DataLayer.ForeignAssetStatus.Get(True, False)
			If Not FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM, False, False)
			.ForeignAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ForeignAssetStatus.Fields.FOREIGNASSETSTATUSID, GALROREN.Common.DAL.Silos.ForeignAssetStatus.Fields.FOREIGNASSETSTATUSNAME)
			' -------------------------
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
			If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
			.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
			' -------------------------
			FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
			If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
			.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
			If Not _cfg.IsInitialised Then
				' A spawned screen skips the remembered location; the value selected here is then
				' stored back so later screens can reuse it.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
				FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
			End If
			' The sales order selector button is shown only when a consignment client is selected.
			If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
				.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
			Else
				.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden
			End If
			SalesOrderIDFilterSelector_SetDisplayValue()
			Settings.WFSV.IsSuppressEvents = False
			' This check runs after events are turned back on, so the filter button state matches
			' the final client selection.
			If _cfg.DataBinder.Filters_IsValid() Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If
		End With
	End Sub

#End Region
#Region "Filters"

	Public Function Filters_IsValid() As Boolean
    ' The filters are valid only when a consignment client is selected; no other filter is
    ' checked.
    Return If(Not _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue, False, True)
  End Function

  Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      Dim SalesOrderID = .SalesOrderID
      If SalesOrderID.HasValue Then
        ' The sales order is looked up by ID alone; the first row's full name is shown, and an
        ' empty result clears the display.
        Dim cacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
        If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
        If Not cacheItem.IsEmpty Then
          .SalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
        Else
          .SalesOrderIDFilterSelector.Value = Nothing
        End If
      Else
        .SalesOrderIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

#End Region

End Class

End Namespace
