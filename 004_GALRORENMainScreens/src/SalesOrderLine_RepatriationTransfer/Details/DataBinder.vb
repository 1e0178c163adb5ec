' Binds a screen for transferring lines of one sales order: RefreshControls loads the order into
' SCREENDATA and copies its fields into _cfg.Fields, RefreshMainFilters fills the filter lookups
' and picks the starting filter values, Refresh_Grid fetches the candidate lines into Grid_DATA
' and the grid, and Grid_Save sends each changed row to SalesOrderTransferLine_Add. On first
' initialisation RefreshMainFilters reads the order fields that RefreshControls sets, so it relies
' on RefreshControls having run first. Rows that fail to save are copied into Grid.ErrorData, and
' the next Refresh_Grid merges them back into the fetched table and then clears it. Data-layer
' failures are raised as ScreenDataException, and of these methods only Refresh_Grid catches them
' and aborts the screen.
Option Explicit

Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_RepatriationTransfer.Details
	Public Class DataBinder

		' Private Members
		Private ReadOnly _cfg As Configuration	'' PLEASE ALWAYS USE THIS AS THE REFERENCE TO THE CONFIGURATION CLASS

		''' <summary>
		''' Cleared by the constructor and again at the end of RefreshControls, so freshly loaded
		''' values never count as unsaved edits.
		''' </summary>
		Public Property IsDirty As Boolean = False

		' New
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		' This function should set all the screen data
		' It must check & handle the cache item
		' IT MUST NOT SET ANY CONTROL VALUES BECAUSE THAT IS SOMETIME DONE ON SCREEN INITIALISATION
		Private Sub LoadScreenData()
			' Fills SCREENDATA.CacheItem only when a sales order id is set and leaves it Nothing
			' otherwise. RefreshControls guards every read of the cache item with the same
			' HasValue test for this reason.
			With _cfg.Fields
				If .SalesOrderID.HasValue Then
					' Get the sales order data
					Dim cacheItem As Common.DAL.Framework.CacheItem = DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)
					' A failed fetch and a fetch that does not return exactly one row both throw,
					' with different flags. Nothing here catches the exception, so it propagates
					' to whoever called RefreshControls.
					If cacheItem.Success = False Then
						Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
					ElseIf cacheItem.IsSingleRow = False Then
						Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
					End If
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With

		End Sub

		' This function should set all the STARTING CONTROL VALUES
		Public Sub RefreshControls()
			Dim f As Fields = _cfg.Fields

			' Events stay suppressed while the fields are reassigned, so change handlers don't
			' react to values that are only being loaded. Both exit paths below turn suppression
			' back off.
			WFSV.IsSuppressEvents = True

			' Clears the order fields only on first initialisation, then takes the order id from
			' the spawn parameters. Later refreshes keep the current id and reload that order.
			If Not _cfg.IsInitialised Then
				f.ConsignmentClientID = Nothing
				f.IsOpenTransfer = False
				f.LocationID = Nothing
				f.RepatriatedFromClientID = Nothing
				f.SalesOrderFullName = Nothing
				f.SalesOrderID = Nothing
				f.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
			End If

			' Load any data specifically for this run method here and set it to the SCREENDATA class inside the known Load method
			' All lookup lists, etc should NOT be loaded here, they will ALWAYS be loaded in the specific Initialisation routines below
			' Any error/validation messages can be handled in here

			LoadScreenData()

			' LoadScreenData may have triggered an abort; event suppression is lifted before the
			' early exit so the screen is not left with events off.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			Else
				With f
					' Each field is copied only when an order id is set, because
					' SCREENDATA.CacheItem is Nothing otherwise and GetSingleValue would have
					' nothing to read.
					If .SalesOrderID.HasValue Then .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)

					If .SalesOrderID.HasValue Then .IsOpenTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.ISOPENTRANSFER, True)

					If .SalesOrderID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.LOCATIONID, True)

					If .SalesOrderID.HasValue Then .RepatriatedFromClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.REPATRIATEDFROMCLIENTID, True)

					If .SalesOrderID.HasValue Then .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)

				End With
			End If

			WFSV.IsSuppressEvents = False
			IsDirty = False
		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		'REFRESH_GRID
		Public Sub Refresh_Grid()
			' Everything inside the Try is caught: any exception becomes an abort, and the Finally
			' shows the critical-error screen whenever the abort flag is set. That includes a flag
			' that was already set before this call.
			Dim f As Fields = _cfg.Fields
			Try
				' With no sales order the grid is hidden and no list is fetched. With an order,
				' the list query receives every filter value together with the order id.
				If f.SalesOrderID.HasValue Then
					Grid_DATA.CacheItem = DataLayer.SalesOrderLine_RepatriationTransferList.Get(f.AssetModelIDFilterComboBox.SelectedValue, f.AssetSerialNoFilterTextBox.Value, f.AssetTypeIDFilterComboBox.SelectedValue, f.CurrentSalesOrderID, f.CurrentServiceContractIDFilterComboBox.SelectedValue, f.FilterAssetStatusIDFilterComboBox.SelectedValue, f.IsNotPendingTransferFilterCheckBox.IsChecked.Value, f.LocationIDFilterComboBox.SelectedValue, f.ManufacturerIDFilterComboBox.SelectedValue, f.OwnerClientIDFilterComboBox.SelectedValue, f.SalesOrderID, f.StockCageStockLocationNameFilterTextBox.Value, f.ConsignmentClientIDFilterComboBox.SelectedValue, f.HandlingUnitStockLocationNameFilterTextBox.Value, f.CriticalFailureCategoryIDFilterComboBox.SelectedValue)
					If Grid_DATA.CacheItem.Success = False Then
						Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
					End If
					f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
					' The five extra columns hold per-row editing state. Each fetched row starts
					' valid, not deleted, unchanged, with no error flag and empty error text, and
					' Grid_Save later selects rows by the changed and deleted flags.
					Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data
					' This line assumes that one of the Add()s below is bound to the VALID column in grid design
					gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' Error rows from the last failed save are merged in before the grid is shown.
					' Because ErrorData was cloned from Grid.Data, its column layout matches this
					' table, including the added state columns, so assigning ItemArray copies the
					' values position by position.
					If f.Grid.ErrorData IsNot Nothing Then
						' The below is just an example of how an ErrorData table can be used to replace failed
						' save rows with their original form plus any ErrorData attached to that row, so that a
						' user can see that data on failure
						Dim noMatchingRowMessages As New List(Of String)
						' We're going to assume the key column for this is the Primary Key and selectively depart from that below
						' if other column contents need to be superseded by the ErrorData (such as when a column has just been calculated
						' after a save failure e.g. 'readonly' Grand Total calculation when the Quantity or the Price were found to be invalid)
						For Each operationsRow As Data.DataRow In f.Grid.ErrorData.Rows
							' Rows are matched on SalesOrderLineID. Example: three error rows, one
							' matching a fetched line, one whose line is gone and one with no id,
							' give one replaced row, one message and one row inserted at index 0.
							Dim groupedDetailPrimaryKeyFieldItem As Integer? = operationsRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
							If groupedDetailPrimaryKeyFieldItem.HasValue Then
								Dim matchingRows = From row As DataRow In gridDataTable.Rows
												  Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = groupedDetailPrimaryKeyFieldItem
												  Select row
								If (matchingRows.Any()) Then
									' The matched grid row takes all of the error row's values,
									' including its error flag and text, so the user sees the
									' values that failed rather than the reloaded ones.
									gridDataTable.Rows(gridDataTable.Rows.IndexOf(matchingRows(0))).ItemArray = operationsRow.ItemArray
								Else
									Dim errorText As String = operationsRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' An error row whose line no longer exists in the fetched data
									' cannot be shown in the grid, so its id and error text are
									' collected for one message box after the loop.
									noMatchingRowMessages.Add(Fields.Grid_Columns.SalesOrderLineID.ColumnName & ": " & groupedDetailPrimaryKeyFieldItem & vbNewLine & errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine)
								End If
							Else
								' FOR NEW RECORDS (no key value), JUST ADD IT TO THE TOP OF THE GRID DATATABLE
								Dim newRow As DataRow = gridDataTable.NewRow()
								newRow.ItemArray = operationsRow.ItemArray
								' Rows without a key are new, so there is nothing to match them
								' against; they are inserted at the top of the table.
								gridDataTable.Rows.InsertAt(newRow, 0)
							End If
						Next
						If noMatchingRowMessages.Count > 0 Then
							MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine & "Rows affected:" & vbNewLine & vbNewLine & String.Join(vbNewLine, noMatchingRowMessages.ToArray()), False)
						End If

						' The error button is shown when at least one error row reached the grid,
						' whether replaced or inserted. In the three-row example, 3 > 1, so it is
						' set to VIEW; if every error row had been unmatched, it would stay
						' hidden.
						If f.Grid.ErrorData.Rows.Count > noMatchingRowMessages.Count Then
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW	'- just in case there were rows added in, it might be good to be able to see them
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
						End If
						' Merged error rows are treated as unsaved, so the grid stays dirty and
						' Grid_Save can try them again.
						f.Grid.IsDirty = True
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
						f.Grid.IsDirty = False
					End If
					' ErrorData is cleared after merging, so the next refresh shows plain fetched
					' data unless another save fails.
					f.Grid.ErrorData = Nothing

					f.Grid.RefreshGrid(gridDataTable, Nothing)
					f.Grid.ControlPermissions.DesignPermissionType = PermissionType.EDIT
				Else
					f.Grid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
				End If
				' The permission chosen above only takes effect when it is applied here, on both
				' the order and no-order paths.
				f.Grid.ControlPermissions.ApplyPermissionType()

			Catch sdex As Common.Structures.ScreenDataException
				' A data-layer failure passes its message, parameter text and user message to the
				' abort; any other exception aborts with only the exception itself.
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		' *****************************************************************************************************************
		' FILTERS BAR PANEL
		' *****************************************************************************************************************

		'REFRESH_LOOKUPS_FILTER_PANEL
		Public Sub RefreshMainFilters()
			' Event suppression is on while lookups are rebound and selections set, so the
			' dependent filters below are rebuilt here rather than by change handlers.
			Dim f As Fields = _cfg.Fields
			WFSV.IsSuppressEvents = True

			' Clears all filters only on first initialisation. On later refreshes the user's
			' current selections are kept and the lookups are rebound around them.
			If Not _cfg.IsInitialised Then
				f.OwnerClientIDFilterComboBox.SelectedValue = Nothing
				f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				f.LocationIDFilterComboBox.SelectedValue = Nothing
				f.HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
				f.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
				f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				f.AssetModelIDFilterComboBox.SelectedValue = Nothing
				f.ManufacturerIDFilterComboBox.SelectedValue = Nothing
				f.CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
				f.CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
				f.CurrentSalesOrderID = Nothing
				f.AssetSerialNoFilterTextBox.Value = Nothing
				f.StockCageStockLocationNameFilterTextBox.Value = Nothing
				f.IsNotPendingTransferFilterCheckBox.IsChecked = False
			End If
			' ************************************************************************************************
			' MAINFILTERS
			FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
			If FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM, False, False)
			Else
				f.OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

				' When the screen was not spawned with values, the owner filter defaults to the
				' order's consignment client. When it was spawned with values, the spawn parameter
				' is used instead.
				If Not (_cfg.IsInitialised) Then
					If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
						f.OwnerClientIDFilterComboBox.SelectedValue = _cfg.Fields.ConsignmentClientID
					End If
					If _cfg.SpawnParameters.HasSpawnCallValue Then
						f.OwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
					End If
				End If
			End If

			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
			If FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
			Else
				f.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

				' Without spawn values, the consignment filter defaults to the order's
				' repatriated-from client, not to its consignment client.
				If Not (_cfg.IsInitialised) Then
					If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
						f.ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.Fields.RepatriatedFromClientID
					End If
					If _cfg.SpawnParameters.HasSpawnCallValue Then
						f.ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
					End If
				End If
			End If

			FILTER_PANEL_DATA.LocationID_CACHEITEM = DataLayer.Location.Get(Nothing)
			If FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
			Else
				f.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)

				' Without spawn values, the location filter starts at the order's location.
				If Not (_cfg.IsInitialised) Then
					If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
						f.LocationIDFilterComboBox.SelectedValue = _cfg.Fields.LocationID
					End If
					If _cfg.SpawnParameters.HasSpawnCallValue Then
						f.LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
					End If
				End If
			End If

			FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = DataLayer.AssetStatus.Get(Nothing, True, False, False, False, False, False, False)
			If FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM, False, False)
			Else
				f.FilterAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data, Common.DAL.Silos.AssetStatus.Fields.ASSETSTATUSID, Common.DAL.Silos.AssetStatus.Fields.ASSETSTATUSNAME)

				' Without spawn values, the asset status filter starts on the fixed value -5;
				' otherwise it uses the spawn parameter.
				If Not (_cfg.IsInitialised) Then
					If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
						f.FilterAssetStatusIDFilterComboBox.SelectedValue = -5
					End If
					If _cfg.SpawnParameters.HasSpawnCallValue Then
						f.FilterAssetStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterAssetStatusID
					End If
				End If
			End If

			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
			If FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
			Else
				f.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
			End If

			FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = DataLayer.Manufacturer.Get()
			If FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
			Else
				f.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
			End If

			FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = DataLayer.FailureCategory_List.Get(Nothing, False, Nothing, Nothing)
			If FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Success = False Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM, False, False)
			Else
				f.CriticalFailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Data, Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYID, Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYNAME)
			End If

			If Not (_cfg.IsInitialised) AndAlso Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
				f.IsNotPendingTransferFilterCheckBox.IsChecked = False
			End If

			' The model list is loaded only when an asset type is chosen, and it is limited to
			' that type. With no type chosen, the model filter is cleared and made view-only, so a
			' stale model can't outlive its type.
			If f.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
				' Asset type selector previously had 'All' available with value 0 so it was not possible to scope to one owner without
				' resetting that value or setting the current value to nothing. Now if resetting to a 'None' value, the 'All' option
				'	is no longer available and all other values need to be dynamically filtered by the parent selector
				FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, False)
				If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then
					Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
				Else
					f.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
					f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
				End If
			Else
				f.AssetModelIDFilterComboBox.SelectedValue = Nothing
				f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VIEW
			End If

			' The service contract list needs both an asset type and an owner, and is limited by
			' both. If either is missing, the contract filter is cleared and made view-only.
			If (f.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing) And (f.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing) Then
				' Asset type selector previously had 'All' available with value 0 so it was not possible to scope to one owner without
				' resetting that value or setting the current value to nothing. Now if resetting to a 'None' value, the 'All' option
				'	is no longer available and all other values need to be dynamically filtered by the parent selector
				FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(Nothing,
																												f.AssetTypeIDFilterComboBox.SelectedValue,
																												Nothing,
																												f.OwnerClientIDFilterComboBox.SelectedValue,
																												False, False, False, False)
				If FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success = False Then
					Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM, False, False)
				Else
					f.CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					f.CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
				End If
			Else
				f.CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
				f.CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VIEW
			End If

			' The current-sales-order selector button is shown only when a consignment client is
			' chosen.
			If f.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
				f.CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
			Else
				f.CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.HIDDEN
			End If

			' Refreshes the text of the sales order selector so it matches CurrentSalesOrderID
			' after any reset above.
			CurrentSalesOrderIDFilterSelector_SetDisplayValue()

			WFSV.IsSuppressEvents = False

			' The filter button is shown only when Filters_IsValid passes. The check goes through
			' the binder held by the configuration.
			If _cfg.DataBinder.Filters_IsValid Then
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EDIT
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HIDDEN
			End If
		End Sub

		' NEW_FILTERS_IS_VALID
		Public Function Filters_IsValid() As Boolean
			' Owner, consignment client, location, asset status and asset type are required
			' filters. Any one of them being Nothing makes the filter set invalid, and only then
			' is Filters_IsSelected consulted.
			With _cfg.Fields
				If .OwnerClientIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				ElseIf .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				ElseIf .LocationIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				ElseIf .FilterAssetStatusIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				ElseIf .AssetTypeIDFilterComboBox.SelectedValue Is Nothing Then
					Return False
				ElseIf Filters_IsSelected() = False Then
					Return False
				End If
				Return True
			End With
		End Function

		Public Function Filters_IsSelected() As Boolean
			With _cfg.Fields
				' Returns True as soon as any filter has a value, or when the not-pending-transfer
				' box is ticked. It returns False only when every filter is empty and the box is
				' not ticked.
				If .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then
					Return True
				ElseIf .FilterAssetStatusIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .CurrentServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .CriticalFailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .CurrentSalesOrderID IsNot Nothing Then
					Return True
				ElseIf .AssetSerialNoFilterTextBox.Value IsNot Nothing Then
					Return True
				ElseIf .StockCageStockLocationNameFilterTextBox.Value IsNot Nothing Then
					Return True
				ElseIf .IsNotPendingTransferFilterCheckBox.IsChecked = True Then
					Return True
				End If
				Return False
			End With
		End Function

		Public Sub CurrentSalesOrderIDFilterSelector_SetDisplayValue()
			With _cfg.Fields
				' Looks up the chosen order id and shows the first result's full name. If no order
				' is chosen or the search returns no rows, the selector text is cleared; a failed
				' search throws.
				If .CurrentSalesOrderID IsNot Nothing Then
					Dim cacheItem As Common.DAL.Framework.CacheItem = DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .CurrentSalesOrderID, False, False, False, False)
					If cacheItem.Success = False Then
						Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
					Else
						If cacheItem.IsEmpty = False Then
							.CurrentSalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
						Else
							.CurrentSalesOrderIDFilterSelector.Value = Nothing
						End If
					End If
				Else
					.CurrentSalesOrderIDFilterSelector.Value = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Returns the loaded order's full name, which is Nothing when no sales order was loaded on
		''' first initialisation.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			With _cfg.Fields
				Return .SalesOrderFullName
			End With
		End Function

		'GRID_SAVE
		Public Function Grid_Save() As Boolean
			Dim f As Fields = _cfg.Fields
			' A grid that is not dirty skips saving and the counts are not reset, so the result
			' reflects whatever IsSuccess already holds.
			If f.Grid.IsDirty Then
				f.Grid.ResetCounts()

				' Select the changed rows that are not deleted
				Dim updateRows = From changedRow As Data.DataRow In f.Grid.Data
								 Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) And
								changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False
								Select changedRow

				' Iterate through these rows
				For Each updateRow As Data.DataRow In updateRows
					Dim result As Common.DAL.Framework.ProcResult = DataLayer.SalesOrderTransferLine_Add.Execute(updateRow.Field(Of Integer?)(Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERID), updateRow.Field(Of Integer?)(Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.Fields.SALESORDERLINEID))

					If result.Success Then
						f.Grid.SuccessCount += 1
					Else
						' Only failures marked as not validation errors are logged; validation
						' failures are shown on the row only.
						If result.IsNotValidation = True Then
							MainForm.LogScreenProcResultError(result)
						End If
						' The failed row gets the user message and the error flag, so that when
						' Refresh_Grid merges it back the grid shows why it failed.
						updateRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
						updateRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' ErrorData is created on the first failure as an empty copy of the grid's
						' table structure. Every failed row is then imported into it with its
						' current values, for the next Refresh_Grid to restore.
						If f.Grid.ErrorData Is Nothing Then
							f.Grid.ErrorData = f.Grid.Data.Clone()
						End If
						f.Grid.ErrorData.ImportRow(updateRow)

						' The ErrorData standard defines an error row as containing the original values of the row plus any error content
						' to show to the user
						f.Grid.ErrorCount += 1
					End If
				Next
			End If
			Return f.Grid.IsSuccess
		End Function

	End Class
End Namespace
