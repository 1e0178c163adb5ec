' Loads one dispatch order and its lookup lists into a details screen, refreshes six related grids
' and the filters of three tabs, and writes the order, file-grid deletions and uploaded file links
' back through the data layer. Everything passes through the shared configuration's Fields.
' RefreshControls sets DispatchOrderID, and every grid refresh, save and upload keys off it, with
' Nothing meaning a new, unsaved order. Rows that fail on a grid are parked in that grid's
' ErrorData, as the file-grid save shows, and the next refresh of that grid merges them back into
' fresh data. The grid and filter methods turn any failure into an abort-and-close on the
' configuration instead of letting it escape, and the two location filters share one remembered
' location through FilterAutoPopulateHelper.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Namespace DispatchOrder.Details
''' <summary>
''' Holds no controls of its own. Every method reads and writes controls through _cfg.Fields, so the
''' configuration must already expose its fields and spawn parameters before any method here is
''' called.
''' </summary>
Public Class DataBinder
#Region "Properties"
	''' <summary>
	''' Supplies the Fields, the SpawnParameters and the initialisation and abort flags that decide
	''' which branch each method takes. It is set once in the constructor and never replaced.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Covers the main form fields as one unit. RefreshControls and a successful Main_Save set it
	''' to False, while each grid keeps its own separate IsDirty flag.
	''' </summary>
	Public Property IsDirty As Boolean
#End Region
	''' <summary>
	''' Takes the screen configuration and starts with the main form marked as unedited.
	''' </summary>
	Public Sub New(configuration As Configuration)
		IsDirty = False
		_cfg = configuration
		IsDirty = False
	End Sub
	''' <summary>
	''' Puts the single dispatch order row into SCREENDATA.CacheItem when an ID is present, and
	''' clears it when there is none. A failed fetch throws ScreenDataException. So does a fetch
	''' that returns zero rows or several rows, using the form flagged True. In both cases the
	''' previous cache item is left in place, and RefreshControls does not catch the exception.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .DispatchOrderID IsNot Nothing Then
				' The order ID is the only argument, so a refresh always rereads the row as
				' currently stored and does not reuse values already on the form.
				Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)
				If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem)
				If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
				SCREENDATA.CacheItem = cacheItem
			Else
				' A new order has no row to read. The Nothing cache is never dereferenced, because
				' every read in RefreshControls is guarded by the same DispatchOrderID check.
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub
	''' <summary>
	''' Rebuilds every main-form value in a fixed order. On the first call it blanks the hidden
	''' fields and the controls and adopts the spawned ID. It then loads the order row, copies flags
	''' and counts into hidden fields, fills text boxes, and for each combo reloads its list before
	''' selecting the stored value. For a new order it applies spawn defaults instead, but only on
	''' the first call; later calls leave the text boxes and check boxes as the user left them.
	''' </summary>
	Public Sub RefreshControls()
		With _cfg.Fields
			' All of the assignments below run with events suppressed. The flag is cleared again
			' at the end of the method and on the abort exit.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			' Runs on the first call only. The ID is taken from the spawn parameters just then;
			' later calls keep the current ID, which Main_Save replaces with the saved order's ID.
			' For example, after a new order is saved as 42, the next refresh skips this block and
			' loads row 42.
			If Not _cfg.IsInitialised Then
				.ClientID = Nothing
				.DispatchedAssetCount = Nothing
				.DispatchOrderID = Nothing
				.HasActiveDispatchPallet = False
				.HasDispatchOrderImport = False
				.HasMovement = False
				.HasNoDispatchOrderImport = False
				.HasNoUndoDispatchApprovalImport = False
				.HasUndoDispatchApprovalImport = False
				.IsAvailableToProcess = False
				.IsCancelled = False
				.IsComplete = False
				.IsNotAvailableToProcess = False
				.IsNotComplete = False
				.IsSingle = False
				.MaxAssetCount = Nothing
				.PrevIsSpecifiedSerialNo = False
				.StockLocation_DispatchPalletCount = Nothing
				.SubtitleText = Nothing
				.TotalAssetCount = Nothing
				.TrafficLightID = Nothing
				.SourceFilePath = Nothing
				'***Set the form controls to their initial state***
				.AvailableToProcessTextTextBox.Value = Nothing
				.ChargeableMovementTextTextBox.Value = Nothing
				.ClientPORefTextBox.Value = Nothing
				.CompletedTextTextBox.Value = Nothing
				.ConsignmentClientIDComboBox.SelectedValue = Nothing
				.DispatchOrderNoTextTextBox.Value = Nothing
				.DispatchOrderPriorityIDComboBox.SelectedValue = Nothing
				.DispatchOrderStatusNameTextBox.Value = Nothing
				.DispatchOrderTypeIDComboBox.SelectedValue = Nothing
				.DispatchToClientIDComboBox.SelectedValue = Nothing
				.IsRepatriationCheckBox.IsChecked = False
				.IsSpecifiedSerialNoCheckBox.IsChecked = False
				.LastDispatchedDateTimeTextBox.Value = Nothing
				.NotesTextBox.Value = Nothing
				.OrderDateTimeDateTimePicker.Value = Nothing
				.OwnerClientIDComboBox.SelectedValue = Nothing
				.PickedPercentTextBox.Value = Nothing
				.PickingCompleteDateTextBox.Value = Nothing
				.DispatchToAddressIDComboBox.SelectedValue = Nothing
				' The file sub type is blanked here and set again further down once the ID is
				' known, so SaveFile always receives a value chosen by this refresh.
				.FileSubTypeID = Nothing
				'*it's safe to deal with source data now
				.DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
			End If
			' Runs after the reset block, so an ID adopted from the spawn parameters on the first
			' call decides whether a row is fetched at all.
			LoadScreenData()
			' Stops before any cached value is read if the configuration has already been flagged
			' to abort. Suppression is switched off first so events work again for whatever
			' handles the abort.
			If _cfg.IsAbortAndClose Then
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				Exit Sub
			End If
			' The hidden fields are filled first. ClientID holds the consignment client and is
			' later passed to the file upload in SaveFile.
			If .DispatchOrderID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.CONSIGNMENTCLIENTID)
			If .DispatchOrderID IsNot Nothing Then .DispatchedAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHEDASSETCOUNT)
			' The Boolean flags below stay False for a new order. For a new order they are only
			' ever set in the first-call reset block.
			If .DispatchOrderID IsNot Nothing Then .HasActiveDispatchPallet = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASACTIVEDISPATCHPALLET)
			If .DispatchOrderID IsNot Nothing Then .HasDispatchOrderImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASDISPATCHORDERIMPORT)
			If .DispatchOrderID IsNot Nothing Then .HasMovement = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASMOVEMENT)
			If .DispatchOrderID IsNot Nothing Then .HasNoDispatchOrderImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASNODISPATCHORDERIMPORT)
			If .DispatchOrderID IsNot Nothing Then .HasNoUndoDispatchApprovalImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASNOUNDODISPATCHAPPROVALIMPORT)
			If .DispatchOrderID IsNot Nothing Then .HasUndoDispatchApprovalImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.HASUNDODISPATCHAPPROVALIMPORT)
			If .DispatchOrderID IsNot Nothing Then .IsAvailableToProcess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISAVAILABLETOPROCESS)
			If .DispatchOrderID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISCANCELLED)
			If .DispatchOrderID IsNot Nothing Then .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISCOMPLETE)
			If .DispatchOrderID IsNot Nothing Then .IsNotAvailableToProcess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISNOTAVAILABLETOPROCESS)
			If .DispatchOrderID IsNot Nothing Then .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISNOTCOMPLETE)
			If .DispatchOrderID IsNot Nothing Then .IsSingle = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISSINGLE)
			If .DispatchOrderID IsNot Nothing Then .MaxAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.MAXASSETCOUNT)
			' Reads the same column as the serial-number checkbox further down, but into a
			' separate field. The value as loaded therefore survives whatever the user ticks
			' afterwards.
			If .DispatchOrderID IsNot Nothing Then .PrevIsSpecifiedSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISSPECIFIEDSERIALNO)
			If .DispatchOrderID IsNot Nothing Then .StockLocation_DispatchPalletCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.STOCKLOCATION_DISPATCHPALLETCOUNT)
			' Feeds GetScreenSubTitle. It stays Nothing for a new order, because the reset block
			' clears it and no row is read.
			If .DispatchOrderID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.SUBTITLETEXT)
			If .DispatchOrderID IsNot Nothing Then .TotalAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.TOTALASSETCOUNT)
			If .DispatchOrderID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.TRAFFICLIGHTID)
			' The text boxes from here onward are filled only for an existing order. For a new
			' order they keep the blanks set on the first call.
			If .DispatchOrderID IsNot Nothing Then .AvailableToProcessTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.AVAILABLETOPROCESSTEXT)
			If .DispatchOrderID IsNot Nothing Then .ChargeableMovementTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.CHARGEABLEMOVEMENTTEXT)
			If .DispatchOrderID IsNot Nothing Then .ClientPORefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.CLIENTPOREF)
			If .DispatchOrderID IsNot Nothing Then .CompletedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.COMPLETEDTEXT)
			'*CacheItem is reused in controls below, so need to reload
			SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, .DispatchOrderID Is Nothing, False, False, False, True, False, False, False, Nothing)
			' A failed list load throws out of RefreshControls with suppression still on. Nothing
			' in this method catches it.
			If Not SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM)
			' Binds ClientID as the value and ClientName as the display. The list is loaded before
			' the selection is set, so the stored ID has an item to match.
			.ConsignmentClientIDComboBox.Initialize(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.ClientID, Common.DAL.Silos.Client_SimpleList.Fields.ClientName)
			If .DispatchOrderID IsNot Nothing Then .ConsignmentClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.CONSIGNMENTCLIENTID)
			' A new order takes the spawned consignment client only on the first call. Later
			' refreshes do not reapply the spawn value.
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .ConsignmentClientIDComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
			If .DispatchOrderID IsNot Nothing Then .DispatchOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERNOTEXT)
			'*CacheItem is reused in controls below, so need to reload
			SCREENDATA.DispatchOrderPriorityIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.DispatchOrderPriority.Get
			If Not SCREENDATA.DispatchOrderPriorityIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DispatchOrderPriorityIDComboBox_CACHEITEM)
			.DispatchOrderPriorityIDComboBox.Initialize(SCREENDATA.DispatchOrderPriorityIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DispatchOrderPriority.Fields.DispatchOrderPriorityID, Common.DAL.Silos.DispatchOrderPriority.Fields.PriorityName)
			' The stored priority ID is selected only after the list above has been bound.
			If .DispatchOrderID IsNot Nothing Then .DispatchOrderPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERPRIORITYID)
			If .DispatchOrderID IsNot Nothing Then .DispatchOrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERSTATUSNAME)
			'*CacheItem is reused in controls below, so need to reload
			SCREENDATA.DispatchOrderTypeIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.DispatchOrderType.Get
			If Not SCREENDATA.DispatchOrderTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DispatchOrderTypeIDComboBox_CACHEITEM)
			.DispatchOrderTypeIDComboBox.Initialize(SCREENDATA.DispatchOrderTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DispatchOrderType.Fields.DispatchOrderTypeID, Common.DAL.Silos.DispatchOrderType.Fields.DispatchOrderTypeName)
			If .DispatchOrderID IsNot Nothing Then .DispatchOrderTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERTYPEID)
			'*CacheItem is reused in controls below, so need to reload
			SCREENDATA.DispatchToClientIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, .DispatchOrderID Is Nothing, False, False, False, False, False, False, False, Nothing)
			If Not SCREENDATA.DispatchToClientIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DispatchToClientIDComboBox_CACHEITEM)
			.DispatchToClientIDComboBox.Initialize(SCREENDATA.DispatchToClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Client_SimpleList.Fields.ClientID, Common.DAL.Silos.Client_SimpleList.Fields.ClientName)
			If .DispatchOrderID IsNot Nothing Then .DispatchToClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHTOCLIENTID)
			' On the first call for a new order, the dispatch-to client comes from the spawn
			' parameters. Because this happens before the address block, that spawned client also
			' enables the address combo.
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .DispatchToClientIDComboBox.SelectedValue = _cfg.SpawnParameters.DispatchToClientID
			If .DispatchOrderID IsNot Nothing Then .IsRepatriationCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISREPATRIATION)
			' A spawned repatriation flag is applied only to a new order on its first refresh.
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsRepatriationCheckBox.IsChecked = _cfg.SpawnParameters.IsRepatriation
			' The caption is worked out from whatever the checkbox now holds, whether that came
			' from the row or from the spawn parameters. Checked gives "Owner: *" and unchecked
			' gives "Owner: ".
			If .IsRepatriationCheckBox.IsChecked Then
				.OwnerClientIDComboBox_Label.Caption = "Owner: *"
			Else
				.OwnerClientIDComboBox_Label.Caption = "Owner: "
			End If
			If .DispatchOrderID IsNot Nothing Then .IsSpecifiedSerialNoCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DispatchOrder.Fields.ISSPECIFIEDSERIALNO)
			' A new order always starts with the serial-number box unticked on its first refresh.
			' No spawn parameter is used for it.
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsSpecifiedSerialNoCheckBox.IsChecked = False
			If .DispatchOrderID IsNot Nothing Then .LastDispatchedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.DispatchOrder.Fields.LASTDISPATCHEDDATETIME)
			If .DispatchOrderID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DispatchOrder.Fields.NOTES)
			If .DispatchOrderID IsNot Nothing Then .OrderDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.DispatchOrder.Fields.ORDERDATETIME)
			'*CacheItem is reused in controls below, so need to reload
			SCREENDATA.OwnerClientIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(.DispatchOrderID Is Nothing, True, Nothing, Nothing)
			If Not SCREENDATA.OwnerClientIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.OwnerClientIDComboBox_CACHEITEM)
			.OwnerClientIDComboBox.Initialize(SCREENDATA.OwnerClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Client_OwnerList.Fields.ClientID, Common.DAL.Silos.Client_OwnerList.Fields.ClientName)
			If .DispatchOrderID IsNot Nothing Then .OwnerClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.OWNERCLIENTID)
			' The spawned owner is selected for a new order on the first call only, in the same
			' way as the client defaults above.
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .OwnerClientIDComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
			If .DispatchOrderID IsNot Nothing Then .PickedPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.DispatchOrder.Fields.PICKEDPERCENT)
			If .DispatchOrderID IsNot Nothing Then .PickingCompleteDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.DispatchOrder.Fields.PICKINGCOMPLETEDATE)
			' This line and the next one both set the dispatch order file sub type on the first
			' call, whatever the ID is. Later calls leave FileSubTypeID unchanged, so SaveFile
			' uploads with the value chosen on the first refresh.
			If .DispatchOrderID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.DispatchOrderFile)
			If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.DispatchOrderFile)
			'*CacheItem is reused in controls below, so need to reload
			If .DispatchToClientIDComboBox.SelectedValue IsNot Nothing Then
				.DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				' The client comes from the combo's current selection, not from the row, so a
				' spawned client on a new order drives this query as well.
				SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.Get(.DispatchToClientIDComboBox.SelectedValue, .DispatchOrderID)
				If Not SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM)
				.DispatchToAddressIDComboBox.Initialize(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Address_ByDispatchOrderID.Fields.AddressID, Common.DAL.Silos.Address_ByDispatchOrderID.Fields.ShortAddressText)
			Else
				' Disabling the combo does not clear it. The address selection below still runs
				' for an existing order.
				.DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
			End If
			' The stored address is applied after the list, if there is one, has been bound. This
			' happens even when the combo was disabled because no dispatch-to client is selected.
			If .DispatchOrderID IsNot Nothing Then .DispatchToAddressIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHTOADDRESSID)
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
		End With
		' The values just loaded count as unedited. Any change to IsDirty made while the controls
		' were being filled is discarded here.
		IsDirty = False
	End Sub
	''' <summary>
	''' Copies the order date currently shown into the picker's InitialValue. Run after
	''' RefreshControls, it captures the loaded date; run before, it captures whatever the picker
	''' held then.
	''' </summary>
	Public Sub SetControlInitialValues()
		With _cfg.Fields
			.OrderDateTimeDateTimePicker.InitialValue = .OrderDateTimeDateTimePicker.Value
		End With
	End Sub
	''' <summary>
	''' Loads the asset-type lines of the current order into their grid. It adds five row-state
	''' columns and merges back any rows left in the grid's ErrorData by an earlier failed save. The
	''' grid is hidden when there is no order ID. Any exception becomes an abort-and-close on the
	''' configuration, and the Finally block reports the abort through MainForm whether it came from
	''' here or was already set.
	''' </summary>
	Public Sub Refresh_DispatchOrderAssetTypeGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' The order ID is the only filter, so the grid shows every asset-type line of
					' the order.
					DispatchOrderAssetTypeGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.DispatchOrderAssetType_List.Get(.DispatchOrderID)
					If Not DispatchOrderAssetTypeGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(DispatchOrderAssetTypeGrid_DATA.CacheItem)
					' The runtime permission is enabled before the data is bound. The design
					' permission is set after binding, and both are applied together at the end.
					.DispatchOrderAssetTypeGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = DispatchOrderAssetTypeGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .DispatchOrderAssetTypeGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .DispatchOrderAssetTypeGrid.ErrorData.Rows
							' A row's key decides how it is merged. A key found in the fresh data
							' overwrites that row, a key that is missing is reported, and a
							' Nothing key is treated as a row never saved and inserted.
							Dim dispatchOrderAssetTypeID As Integer? = errorRow.Field(Of Integer?)(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID.ColumnName)
							If Not dispatchOrderAssetTypeID Is Nothing Then
								' Matches on the key column. With a Nothing key in the fresh data
								' the comparison is Nothing and the row does not match.
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID.ColumnName) = dispatchOrderAssetTypeID).Select(Function(row) row)
								' The row was removed from the source since the failure. Its error
								' cannot be shown on the grid, so it is collected for the message
								' below.
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Builds one message entry from the key column name and value,
									' a line break, and the stored error text from its first
									' asterisk onward.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID.ColumnName, dispatchOrderAssetTypeID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									' Overwrites the first matching row with the failed row's
									' values. This brings back what the user entered together with
									' the error flag and error text.
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								' Rows without a key are added as new rows at position 0. Each
								' insert pushes the earlier ones down, so error rows A then B end
								' up with B above A.
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						' All rows that could not be placed are reported together in one message,
						' with one entry per row.
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .DispatchOrderAssetTypeGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						' Restored error rows count as pending edits, so the grid's own save will
						' process them again.
						.DispatchOrderAssetTypeGrid.IsDirty = True
					Else
						Fields.DispatchOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						' With no error rows, the freshly loaded grid counts as unedited.
						.DispatchOrderAssetTypeGrid.IsDirty = False
					End If
					'reset error data
					.DispatchOrderAssetTypeGrid.ErrorData = Nothing
					'display the grid
					.DispatchOrderAssetTypeGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.DispatchOrderAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					' A new order has no rows to show, so the whole grid is hidden rather than
					' shown empty.
					.DispatchOrderAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				' Applies whatever the branches above set. It runs for both the new-order and the
				' existing-order case.
				.DispatchOrderAssetTypeGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			' Exit Sub inside a Catch still runs the Finally block. The abort set here is
			' therefore reported to MainForm before the method returns.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			' Any other exception is recorded with the exception alone. No parameter text or user
			' message is passed.
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Follows the same load, merge and permission steps as the asset-type grid. The query is
	''' narrowed by three filter combos on the tab: asset type, asset model and approval status.
	''' Whatever those combos hold at call time is used, so the values set by
	''' RefreshTabFilters_SalesOrderLineTab, including spawn defaults, shape the rows returned.
	''' </summary>
	Public Sub Refresh_SalesOrderLineGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' The asset type comes before the order ID in the argument list. An empty
					' combo passes Nothing for its filter.
					SalesOrderLineGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.Get(.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, .DispatchOrderID, .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue, .SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.SelectedValue)
					If Not SalesOrderLineGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(SalesOrderLineGrid_DATA.CacheItem)
					.SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = SalesOrderLineGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .SalesOrderLineGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .SalesOrderLineGrid.ErrorData.Rows
							' Sales order lines are matched on SalesOrderLineID. Error rows
							' without one are inserted at the top, as in the grid above.
							Dim salesOrderLineID As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)
							If Not salesOrderLineID Is Nothing Then
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = salesOrderLineID).Select(Function(row) row)
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' The message entry follows the same format as the other
									' grids, keyed by SalesOrderLineID.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName, salesOrderLineID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .SalesOrderLineGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						.SalesOrderLineGrid.IsDirty = True
					Else
						Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.SalesOrderLineGrid.IsDirty = False
					End If
					'reset error data
					.SalesOrderLineGrid.ErrorData = Nothing
					'display the grid
					.SalesOrderLineGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					.SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				.SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Lists stock cages for the order, filtered by a location combo and a has-current-asset
	''' checkbox. Merging is keyed on StockCageStockLocationID. Everything else follows the pattern
	''' of the grids above.
	''' </summary>
	Public Sub Refresh_DispatchOrderStockLocation_StockCageGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' IsChecked is read through Value, so the checkbox must hold True or False.
					' RefreshTabFilters_DispatchOrderStockLocation_StockCageTab sets it True on
					' the tab's first use. An empty value would fall through to the general catch
					' and abort.
					DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.Get(.DispatchOrderID, .DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.IsChecked.Value, .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue)
					If Not DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem)
					.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .DispatchOrderStockLocation_StockCageGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .DispatchOrderStockLocation_StockCageGrid.ErrorData.Rows
							' Rows are matched on the stock-cage stock-location key. A row without
							' a key is inserted as a new row.
							Dim stockCageStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID.ColumnName)
							If Not stockCageStockLocationID Is Nothing Then
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID.ColumnName) = stockCageStockLocationID).Select(Function(row) row)
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Entries for rows that can no longer be found are labelled
									' with the StockCageStockLocationID column name and value.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID.ColumnName, stockCageStockLocationID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .DispatchOrderStockLocation_StockCageGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						.DispatchOrderStockLocation_StockCageGrid.IsDirty = True
					Else
						Fields.DispatchOrderStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.DispatchOrderStockLocation_StockCageGrid.IsDirty = False
					End If
					'reset error data
					.DispatchOrderStockLocation_StockCageGrid.ErrorData = Nothing
					'display the grid
					.DispatchOrderStockLocation_StockCageGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Lists dispatch pallet stock locations for the order, filtered by the location and dispatch
	''' load combos on its tab. Merging is keyed on DispatchPalletStockLocationID.
	''' </summary>
	Public Sub Refresh_StockLocation_DispatchPalletGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' The order ID is the third of seven arguments. The first argument and the
					' last three are passed as Nothing.
					StockLocation_DispatchPalletGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.Get(Nothing, .StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue, .DispatchOrderID, .StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.SelectedValue, Nothing, Nothing, Nothing)
					If Not StockLocation_DispatchPalletGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(StockLocation_DispatchPalletGrid_DATA.CacheItem)
					.StockLocation_DispatchPalletGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = StockLocation_DispatchPalletGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .StockLocation_DispatchPalletGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .StockLocation_DispatchPalletGrid.ErrorData.Rows
							' Error rows are matched to the fresh data by the dispatch pallet
							' stock-location key.
							Dim dispatchPalletStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName)
							If Not dispatchPalletStockLocationID Is Nothing Then
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName) = dispatchPalletStockLocationID).Select(Function(row) row)
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' The key column name and value make up the first line of each
									' entry for rows that could not be placed.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName, dispatchPalletStockLocationID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .StockLocation_DispatchPalletGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						' Once error rows are restored, the pallet grid counts as having unsaved
						' edits.
						.StockLocation_DispatchPalletGrid.IsDirty = True
					Else
						Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.StockLocation_DispatchPalletGrid.IsDirty = False
					End If
					'reset error data
					.StockLocation_DispatchPalletGrid.ErrorData = Nothing
					'display the grid
					.StockLocation_DispatchPalletGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.StockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					.StockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				.StockLocation_DispatchPalletGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Lists the dispatch loads linked to the order. The first argument of the query is Nothing,
	''' and merging is keyed on DispatchLoadOrderID. There are no tab filters.
	''' </summary>
	Public Sub Refresh_DispatchLoadOrderGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' Only the order ID narrows this query, and it is passed in second position.
					DispatchLoadOrderGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.DispatchLoadOrder.Get(Nothing, .DispatchOrderID)
					If Not DispatchLoadOrderGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(DispatchLoadOrderGrid_DATA.CacheItem)
					.DispatchLoadOrderGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = DispatchLoadOrderGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .DispatchLoadOrderGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .DispatchLoadOrderGrid.ErrorData.Rows
							' Error rows are matched to the fresh data on DispatchLoadOrderID.
							Dim dispatchLoadOrderID As Integer? = errorRow.Field(Of Integer?)(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName)
							If Not dispatchLoadOrderID Is Nothing Then
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName) = dispatchLoadOrderID).Select(Function(row) row)
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Rows that have gone from the source are listed by
									' DispatchLoadOrderID.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName, dispatchLoadOrderID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .DispatchLoadOrderGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						' Restored error rows mark the load grid dirty, as in the other grids.
						.DispatchLoadOrderGrid.IsDirty = True
					Else
						Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.DispatchLoadOrderGrid.IsDirty = False
					End If
					'reset error data
					.DispatchLoadOrderGrid.ErrorData = Nothing
					'display the grid
					.DispatchLoadOrderGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.DispatchLoadOrderGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					.DispatchLoadOrderGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				.DispatchLoadOrderGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Lists the files attached to the order. Its ErrorData is filled by DispatchOrderFileGrid_Save
	''' when a delete fails, so calling this after a save brings those failed rows back, flagged,
	''' onto the grid.
	''' </summary>
	Public Sub Refresh_DispatchOrderFileGrid()
		Try
			With _cfg.Fields
				If .DispatchOrderID IsNot Nothing Then
					' The order ID is the only argument, matching the key that SaveFile passes
					' when it links new files.
					DispatchOrderFileGrid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.DispatchOrderFile.Get(.DispatchOrderID)
					If Not DispatchOrderFileGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(DispatchOrderFileGrid_DATA.CacheItem)
					.DispatchOrderFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
					Dim gridData As DataTable = DispatchOrderFileGrid_DATA.CacheItem.Data
					'add control fields to store row states in grid data
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					'add any error data rows back into the grid data and maintain sort order
					If .DispatchOrderFileGrid.ErrorData IsNot Nothing Then
						Dim rowError As New List(Of String)
						For Each errorRow As DataRow In .DispatchOrderFileGrid.ErrorData.Rows
							' A row whose delete failed still exists in the source, so it is
							' normally found by DispatchOrderFileID and overwritten with its error
							' values.
							Dim dispatchOrderFileID As Integer? = errorRow.Field(Of Integer?)(Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID.ColumnName)
							If Not dispatchOrderFileID Is Nothing Then
								Dim filteredDataRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID.ColumnName) = dispatchOrderFileID).Select(Function(row) row)
								If Not filteredDataRows.Any() Then
									Dim errorText As String = errorRow.Field(Of String)(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' The error text is added only when it is not Nothing and
									' contains an asterisk. "Locked *by another user" adds "*by
									' another user" and a line break; text with no asterisk adds
									' nothing.
									rowError.Add(String.Format("{0}: {1}{2}{3}", Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID.ColumnName, dispatchOrderFileID, vbCrLf, If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf, "")))
								Else
									gridData.Rows(gridData.Rows.IndexOf(filteredDataRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowError.Count > 0 Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowError.ToArray()))
						End If
						'set error button visibility
						If .DispatchOrderFileGrid.ErrorData.Rows.Count > rowError.Count Then
							Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Else
							Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						' After a failed delete is restored, the grid stays dirty, so the next
						' DispatchOrderFileGrid_Save retries rows still marked deleted.
						.DispatchOrderFileGrid.IsDirty = True
					Else
						Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.DispatchOrderFileGrid.IsDirty = False
					End If
					'reset error data
					.DispatchOrderFileGrid.ErrorData = Nothing
					'display the grid
					.DispatchOrderFileGrid.RefreshGrid(gridData)
					' drop permissions for data load and reapply
					.DispatchOrderFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
				Else
					.DispatchOrderFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If
				.DispatchOrderFileGrid.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Fills the sales order line tab's filter combos in dependency order: approval status, asset
	''' type, then asset models for the chosen type. Spawned asset type and model values are applied
	''' while the tab is not yet marked initialised. Events are suppressed only around each
	''' Initialize call, so the default selections that follow run with suppression off.
	''' </summary>
	Public Sub RefreshTabFilters_SalesOrderLineTab()
		Try
			With _cfg.Fields
				' The approval status list is loaded without arguments and does not depend on the
				' other filters.
				TAB_SALESORDERLINE_FILTER_DATA.DispatchApprovedStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.DispatchApprovedStatus.Get
				If Not TAB_SALESORDERLINE_FILTER_DATA.DispatchApprovedStatusID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.DispatchApprovedStatusID_CACHEITEM)
				'***initialise combobox
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				' Only the binding itself runs with events suppressed. The next line turns
				' suppression off again before the next fetch.
				.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.DispatchApprovedStatusID_CACHEITEM.Data, Common.DAL.Silos.DispatchApprovedStatus.Fields.DispatchApprovedStatusID, Common.DAL.Silos.DispatchApprovedStatus.Fields.DispatchApprovedStatusName)
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				' Both arguments are Nothing, so the asset type list is not narrowed by order or
				' client.
				TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
				If Not TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM)
				'***initialise combobox
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				.SalesOrderLine_AssetTypeIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Data, Common.DAL.Silos.AssetType_SimpleList.Fields.AssetTypeID, Common.DAL.Silos.AssetType_SimpleList.Fields.AssetTypeName)
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				' The spawned asset type is applied only before the tab is initialised. A later
				' refresh keeps the user's choice.
				If _cfg.SpawnParameters.SalesOrderLine_AssetTypeID IsNot Nothing AndAlso Not _cfg.SalesOrderLineTab_IsInitialised Then .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SalesOrderLine_AssetTypeID 'default if not set
				' The model list exists only for a chosen type. Example: with spawned type 3 and
				' model 12 on first use, type 3 is selected, the models of type 3 are loaded, and
				' model 12 is selected below. With no type, the model combo is cleared and
				' disabled.
				If .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, False)
					If Not TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM)
					'***initialise combobox
					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
					.SalesOrderLine_AssetModelIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelID, Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelName)
					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					.SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					' The model is cleared before the combo is disabled, so a disabled combo never
					' passes a stale model to the sales order line query.
					.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing
					.SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If
				If .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					' The spawned model is applied only when a type is selected, because only then
					' does the model combo hold a list that can contain it.
					If _cfg.SpawnParameters.SalesOrderLine_AssetModelID IsNot Nothing AndAlso Not _cfg.SalesOrderLineTab_IsInitialised Then .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SalesOrderLine_AssetModelID 'default if not set
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Fills the stock cage tab's location filter and restores the location remembered in
	''' FilterAutoPopulateHelper. On the tab's first use it also ticks the has-current-asset
	''' checkbox.
	''' </summary>
	Public Sub RefreshTabFilters_DispatchOrderStockLocation_StockCageTab()
		Try
			With _cfg.Fields
				' Nothing is passed as the only argument, so the location list is not narrowed.
				TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.LocationID_CACHEITEM = Common.Helpers.APSV.DataLayer.Location.Get(Nothing)
				If Not TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.LocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.LocationID_CACHEITEM)
				'***initialise combobox
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.Initialize(TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LocationID, Common.DAL.Silos.Location.Fields.LocationName)
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				' The remembered location is shared with the pallet tab's filter. Either tab picks
				' up the other's last non-empty choice on its next refresh.
				.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue = Common.Helpers.FilterAutoPopulateHelper.LocationID
				' Only a non-empty selection is written back, so a location that is missing from
				' the list does not wipe the remembered value.
				If .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Common.Helpers.FilterAutoPopulateHelper.LocationID = .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue 'stash this value in case of reload
				' Only the first use sets the box, which gives the stock cage grid a value for
				' IsChecked.Value. Later refreshes keep the user's setting.
				If Not _cfg.DispatchOrderStockLocation_StockCageTab_IsInitialised Then .DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.IsChecked = True 'default if not set
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Fills the pallet tab's location and dispatch load filters. It restores the shared remembered
	''' location in the same way as the stock cage tab, but sets no default for the dispatch load
	''' combo.
	''' </summary>
	Public Sub RefreshTabFilters_StockLocation_DispatchPalletTab()
		Try
			With _cfg.Fields
				TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.LocationID_CACHEITEM = Common.Helpers.APSV.DataLayer.Location.Get(Nothing)
				If Not TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.LocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.LocationID_CACHEITEM)
				'***initialise combobox
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				.StockLocation_DispatchPallet_LocationIDFilterComboBox.Initialize(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LocationID, Common.DAL.Silos.Location.Fields.LocationName)
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
				' Reads the location remembered from either tab. Nothing leaves the combo
				' unselected.
				.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue = Common.Helpers.FilterAutoPopulateHelper.LocationID
				' Writes back a non-empty selection only, keeping the shared value in step between
				' the two tabs.
				If .StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Common.Helpers.FilterAutoPopulateHelper.LocationID = .StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue 'stash this value in case of reload
				' The load list is fetched with True as its only argument.
				TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchLoadID_CACHEITEM = Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.Get(True)
				If Not TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchLoadID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchLoadID_CACHEITEM)
				'***initialise combobox
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
				.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.Initialize(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchLoadID_CACHEITEM.Data, Common.DAL.Silos.DispatchLoad_SimpleList.Fields.DispatchLoadID, Common.DAL.Silos.DispatchLoad_SimpleList.Fields.DispatchLoadNoText)
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) : Exit Sub
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex) : Exit Sub
		Finally
			''*****now check for abort and suppress error alerts if occurred while loading*****
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	Public Function SalesOrderLineTabFilters_IsValid() As Boolean
		With _cfg.Fields
		End With
		Return True
	End Function
	Public Function DispatchOrderStockLocation_StockCageTabFilters_IsValid() As Boolean
		With _cfg.Fields
		End With
		Return True
	End Function
	Public Function StockLocation_DispatchPalletTabFilters_IsValid() As Boolean
		With _cfg.Fields
		End With
		Return True
	End Function
	''' <summary>
	''' Returns the subtitle read from the order row during RefreshControls. It is Nothing for a new
	''' order or before the first refresh.
	''' </summary>
	Public Function GetScreenSubTitle() As String
		With _cfg.Fields
			Return .SubtitleText
		End With
	End Function
	Public Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim ret As New List(Of String)
			If ret.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ret))
			Return ret.Count = 0
		End With
	End Function
	''' <summary>
	''' Sends all eleven main-form values to the data layer in one call. It returns whether the save
	''' succeeded. On success it adopts the returned ID, so a new order gets its ID here; for
	''' example, Nothing becomes 42, and the grids and SaveFile then key off 42.
	''' </summary>
	Public Function Main_Save() As Boolean
		With _cfg.Fields
			' Values are passed in the order the Save method expects. Combos pass their
			' SelectedValue, and check boxes pass IsChecked.
			Dim procResult = Common.Helpers.APSV.DataLayer.DispatchOrder.Save(.ClientPORefTextBox.Value, .ConsignmentClientIDComboBox.SelectedValue, .DispatchOrderID, .DispatchOrderTypeIDComboBox.SelectedValue, .DispatchToClientIDComboBox.SelectedValue, .NotesTextBox.Value, .DispatchToAddressIDComboBox.SelectedValue, .IsSpecifiedSerialNoCheckBox.IsChecked, .DispatchOrderPriorityIDComboBox.SelectedValue, .IsRepatriationCheckBox.IsChecked, .OwnerClientIDComboBox.SelectedValue)
			' The returned ID is used even when the order already had one, so DispatchOrderID
			' always reflects what the data layer reports after a successful save.
			If procResult.Success Then
				'*****update with new ID*****
				.DispatchOrderID = procResult.ReturnValue
				'*****since we pass all values in save, we can set all to not dirty*****
				IsDirty = False
			Else
				'*****Show any user validation error*****
				If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
				' The user error message is shown on every failure. Only non-validation failures
				' are also logged.
				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
			End If
			'*****set row version flag, regardless of success as error may be a row version validation*****
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
			' The row-version flag above is recorded before returning. The caller sees both the
			' result and whether a row-version check was involved.
			Return procResult.Success
		End With
	End Function
	''' <summary>
	''' Deletes every file row the user marked as deleted and counts successes and failures on the
	''' grid. Failed rows are copied, with their error text and flag, into ErrorData for
	''' Refresh_DispatchOrderFileGrid to merge back. Nothing is done when the grid is not dirty; the
	''' result then comes straight from the grid's IsSuccess.
	''' </summary>
	Public Function DispatchOrderFileGrid_Save() As Boolean
		With _cfg.Fields
			' The counts are reset only when there is work to do. A clean grid reports from its
			' existing counts.
			If .DispatchOrderFileGrid.IsDirty Then
				' Clears the success and error counts before they are incremented below, so a
				' retry is not added to the previous attempt.
				.DispatchOrderFileGrid.ResetCounts()
				'delete rows from database marked as deleted in the grid
				For Each deletedRow In (From row As DataRow In .DispatchOrderFileGrid.Data
										Where row.Field(Of Boolean?)(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()
										Select row)
					' The ID is read by the data layer's own field name for DispatchOrderFileID.
					' Rows with an empty ISDELETED are not selected, because GetValueOrDefault
					' treats them as False.
					Dim procResult = Common.Helpers.APSV.DataLayer.DispatchOrderFile.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.DispatchOrderFile.Fields.DispatchOrderFileID))
					If procResult.Success Then 'row cascade deleted
						.DispatchOrderFileGrid.SuccessCount += 1
					Else 'row failed - update the datarow and error datatable
						'*****Log error*****
						If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
						'*****process failed row*****
						deletedRow.SetField(Of String)(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
						' The flag and text are set on the grid row itself before it is copied.
						' The copy in ErrorData therefore carries them, and so does the row
						' overwritten on the next refresh.
						deletedRow.SetField(Of Boolean)(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' Clone copies only the table's columns, not its rows. The first failure
						' creates an empty ErrorData with the grid's layout, including the
						' row-state columns.
						If .DispatchOrderFileGrid.ErrorData Is Nothing Then .DispatchOrderFileGrid.ErrorData = .DispatchOrderFileGrid.Data.Clone()
						' ImportRow adds a copy of the failed row. Example: three rows marked
						' deleted with one failure gives SuccessCount 2, ErrorCount 1 and one row
						' in ErrorData.
						.DispatchOrderFileGrid.ErrorData.ImportRow(deletedRow)
						.DispatchOrderFileGrid.ErrorCount += 1
					End If
				Next
			End If
			Return .DispatchOrderFileGrid.IsSuccess
		End With
	End Function
	''' <summary>
	''' Runs only when the caller passes True. For each file in the list box it uploads the file
	''' under FileSubTypeID and ClientID, both set by RefreshControls, and links it to
	''' DispatchOrderID. After Main_Save that ID belongs to the saved order. Failures are gathered
	''' in UpdateErrorList and shown together in one message.
	''' </summary>
	Friend Sub SaveFile(ByVal success As Boolean)
		With _cfg.Fields
			'*****use a temp id handler to track new files through save*****
			If success Then 'only update if file save in dal was a success
				' Loops over a ToList snapshot of the items, so the loop works on a fixed list
				' even if the list box changes during the uploads.
				For Each fileListItem As RalnoRo.WinForms.Controls.ListBoxes.ListBoxItem In .FileListBox.Items.ToList()
					' No existing link ID is used, so every file is saved as a link with fileID
					' Nothing.
					Dim fileID As Integer? = Nothing
					Dim fileName As String = fileListItem.Item2
					' Item2 holds the file name or path that is passed to the upload and later
					' shortened for the error message.
					Dim fileType = Common.Helpers.FileUploadHelper.UploadFile(fileName, .FileSubTypeID, .ClientID, Nothing, Nothing, False, Nothing)
					' A critical upload error means no file reference exists. The link save is
					' skipped for that file and the loop moves on.
					If fileType.IsCriticalError Then
						.UpdateErrorList.Add(fileType.CriticalErrorMessage) 'error storing file in DB so cannot continue
					Else
						'*****Save file link*****
						Dim procResult = Common.Helpers.APSV.DataLayer.DispatchOrderFile.Save(fileID, .DispatchOrderID, fileType.FileRefID)
						' A failed link save does not stop the loop. The remaining files are still
						' uploaded and linked.
						If Not procResult.Success Then
							'*****Log error*****
							If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
							' Only the file name part of the path is shown, followed by the data
							' layer's error message on the next line.
							.UpdateErrorList.Add(String.Format("{0} saving '{1}':{2}{3}", "An error occurred while", IO.Path.GetFileName(fileListItem.Item2), vbCrLf, procResult.ErrorMessage))
						End If
					End If
				Next
				' Collected errors are shown in one message with a blank line between them, and
				' only when at least one was collected.
				If .UpdateErrorList.Count > 0 Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Error(s) occurred while uploading the file(s):" & vbCrLf & vbCrLf & String.Join(vbCrLf & vbCrLf, .UpdateErrorList.ToArray))
				End If
			End If
		End With
	End Sub
End Class
End Namespace
