' Fetches a filtered list of lines for one sales order and, for each row the user changes, adds a
' transfer line. RefreshControls reads the sales order named by the spawn parameters into
' SCREENDATA and copies its client, location, open-transfer flag and full name into the
' configuration's fields. RefreshMainFilters fills the filter combo boxes and picks first-load
' defaults from those fields or from spawn values. Refresh_Grid queries the list with the current
' filters and merges back rows that failed in the last Grid_Save. All state lives in the shared
' Configuration and in the SCREENDATA, FILTER_PANEL_DATA and Grid_DATA caches, and
' WFSV.IsSuppressEvents is held True while controls are set in code.
Option Explicit On

#Region " Imports "

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Enums
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.MaskableControls
Imports RalnoRo.WinForms.Controls.Selectors
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utils
Imports System.ComponentModel

#End Region

Namespace SalesOrderLine_ServiceContractTransfer.Details
	Public Class DataBinder

#Region " Declarations "
		''' <summary>
		''' Shared screen configuration: field values, controls, spawn parameters, and the
		''' initialised and abort-and-close flags that the methods here read or set.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "

		''' <summary>
		''' Cleared by the constructor and at the end of RefreshControls; nothing in this class sets
		''' it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region

#Region " Load Methods "

		''' <summary>
		''' Loads the sales order row for Fields.SalesOrderID into SCREENDATA.CacheItem, or clears
		''' the cache when no order is set. A failed query raises ScreenDataException, and a result
		''' that is not a single row raises it with its second argument True, so callers never read
		''' from a missing or ambiguous order.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .SalesOrderID IsNot Nothing Then
					Dim cr = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)
					If Not cr.Success Then
						Throw New ScreenDataException(cr)
					ElseIf Not cr.IsSingleRow Then
						Throw New ScreenDataException(cr, True)
					Else
						SCREENDATA.CacheItem = cr
					End If
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With

		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True

				' On the first pass only, the screen's own fields are wiped and the order id is
				' taken from the spawn parameters; later refreshes keep the current SalesOrderID
				' and just reload it.
				If Not _cfg.IsInitialised Then
					.ConsignmentClientID = Nothing
					.IsOpenTransfer = False
					.LocationID = Nothing
					.SalesOrderFullName = Nothing
					.SalesOrderID = Nothing

					.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
				End If

				LoadScreenData()

				' Events are re-enabled before leaving early, and the field copies below are
				' skipped when the screen is set to abort and close.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				' Each copy is guarded by SalesOrderID because the cache is Nothing when no order
				' is set; the fields then keep their values, which on the first pass are the
				' Nothing and False set above.
				If .SalesOrderID IsNot Nothing Then
					.ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID)
				End If
				If .SalesOrderID IsNot Nothing Then
					.IsOpenTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISOPENTRANSFER)
				End If
				If .SalesOrderID IsNot Nothing Then
					.LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.LOCATIONID)
				End If
				If .SalesOrderID IsNot Nothing Then
					.SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME)
				End If

				' Events come back on only after every field is set, and IsDirty is cleared
				' because these values were just read from the database.
				WFSV.IsSuppressEvents = False
				IsDirty = False

			End With

		End Sub

#End Region

#Region " Control Initialisation "

		Public Sub SetControlInitialValues()
		End Sub

#End Region

#Region " Grid "

		''' <summary>
		''' Queries the grid list for the current sales order using every filter control's value,
		''' adds bookkeeping columns, merges in rows that failed in the last Grid_Save, and shows or
		''' hides the grid. Every exception is caught and turned into abort-and-close, which the
		''' Finally block reports through MainForm.ScreenCriticalError, so this method does not
		''' rethrow.
		''' </summary>
		Public Sub Refresh_Grid()
			Dim dt As DataTable
			Try
				With _cfg.Fields
					If .SalesOrderID IsNot Nothing Then
						Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetSerialNoFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .CurrentSalesOrderID, .CurrentServiceContractIDFilterComboBox.SelectedValue, .FilterAssetStatusIDFilterComboBox.SelectedValue, .IsNotPendingTransferFilterCheckBox.IsChecked, .LocationIDFilterComboBox.SelectedValue, .ManufacturerIDFilterComboBox.SelectedValue, .SalesOrderID, .StockCageStockLocationNameFilterTextBox.Value, .CriticalFailureCategoryIDFilterComboBox.SelectedValue)
						If Not Grid_DATA.CacheItem.Success Then
							Throw New ScreenDataException(Grid_DATA.CacheItem)

						Else
							.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

							dt = Grid_DATA.CacheItem.Data

							' These five columns are not in the query result; their defaults mark
							' each fresh row as valid, not deleted, unchanged and error-free, so
							' Grid_Save picks only rows later flagged as changed.
							dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
							' ErrorData holds copies of rows that failed in the previous
							' Grid_Save. Each one is matched by SalesOrderLineID: a matching row
							' is overwritten with the failed row's values, including its error
							' text and changed flag. A failed row with no id is inserted at the
							' top, and an id no longer in the result is collected for the message
							' below.
							If .Grid.ErrorData IsNot Nothing Then
								Dim errorData As List(Of String) = New List(Of String)
								For Each errorRow As DataRow In .Grid.ErrorData.Rows
									Dim pk As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
									If pk IsNot Nothing Then
										' A linear search of dt for each error row; Integer? =
										' Integer? yields Nothing when either side is Nothing, so
										' rows in dt with no SalesOrderLineID never match.
										Dim matchingRows = From row In dt.Rows Let drow = CType(row, DataRow) Where drow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = pk Select row
										If Not matchingRows.Any() Then
											Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
											' Reports the id plus the error text from its first
											' '*' onward.
											errorData.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {pk}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}" & "")
										Else
											' Copying ItemArray relies on the error row having the
											' same columns in the same order as dt, bookkeeping
											' columns included.
											dt.Rows.Item(dt.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
										End If
									Else
										Dim newRow = dt.NewRow()
										newRow.ItemArray = errorRow.ItemArray
										dt.Rows.InsertAt(newRow, 0)
									End If
								Next

								If errorData.Count > 0 Then
									MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorData.ToArray)}", False)
								End If

								' The error button column is shown read-only when at least one
								' error row landed on the grid and hidden otherwise. For example,
								' 3 error rows with 1 orphaned gives 3 > 1, so it is shown; 2 rows
								' that are both orphaned gives 2 > 2, so it is hidden.
								If .Grid.ErrorData.Rows.Count > errorData.Count Then
									Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
								Else
									Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
								End If

								' Marked dirty so the restored rows, which keep HASCHANGED True
								' from the failed save, are sent again by Grid_Save; without this
								' Grid_Save would skip them.
								.Grid.IsDirty = True

							Else
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
								.Grid.IsDirty = False

							End If

							' Cleared so each set of failed rows is merged only once, and a later
							' refresh starts from the query result alone.
							.Grid.ErrorData = Nothing
							.Grid.RefreshGrid(dt)

							.Grid.ControlPermissions.DesignPermissionType = PermissionType.Editable

						End If

					Else
						' With no sales order the grid is hidden; ApplyPermissionType then applies
						' whichever permission either branch set.
						.Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

					End If
					.Grid.ControlPermissions.ApplyPermissionType()

				End With

			Catch se As ScreenDataException
				' The parameter text and user message from ScreenDataException are carried into
				' the abort state; any other exception is recorded as it is.
				_cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

#End Region

#Region " Filter Panel "

#Region " Main Filters Methods "

		''' <summary>
		''' Fills every filter combo box from its data layer list and, on the first pass only,
		''' clears and then defaults the selections. Dependent filters (asset model, service
		''' contract, sales order selector) are enabled, locked or hidden from the current parent
		''' selections. Unlike Refresh_Grid, a failed query here raises ScreenDataException to the
		''' caller.
		''' </summary>
		Public Sub RefreshMainFilters()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then
					.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
					.LocationIDFilterComboBox.SelectedValue = Nothing
					.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
					.AssetTypeIDFilterComboBox.SelectedValue = Nothing
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					.ManufacturerIDFilterComboBox.SelectedValue = Nothing
					.CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
					.CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
					.CurrentSalesOrderID = Nothing
					.AssetSerialNoFilterTextBox.Value = Nothing
					.StockCageStockLocationNameFilterTextBox.Value = Nothing
					.IsNotPendingTransferFilterCheckBox.IsChecked = False
				End If

				FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
				If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
				Else
					.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
				End If
				' Without spawn call values, the default client is the one RefreshControls copied
				' from the sales order; with them, the spawn parameter wins. The location filter
				' below follows the same rule.
				If Not _cfg.IsInitialised Then
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.Fields.ConsignmentClientID
					If _cfg.SpawnParameters.HasSpawnCallValue Then .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
				End If

				FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
				If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
				Else
					.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, DAL.Silos.Location.Fields.LOCATIONID, DAL.Silos.Location.Fields.LOCATIONNAME)
				End If
				If Not _cfg.IsInitialised Then
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = _cfg.Fields.LocationID
					If _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
				End If

				FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, True, False, False, False, False, False, False)
				If Not FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM)
				Else
					.FilterAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data, DAL.Silos.AssetStatus.Fields.ASSETSTATUSID, DAL.Silos.AssetStatus.Fields.ASSETSTATUSNAME)
				End If
				If Not _cfg.IsInitialised Then
					' Without spawn values the status filter starts on the fixed id 15; otherwise
					' it starts on the spawned status.
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then .FilterAssetStatusIDFilterComboBox.SelectedValue = 15
					If _cfg.SpawnParameters.HasSpawnCallValue Then .FilterAssetStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterAssetStatusID
				End If

				FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
				If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
				Else
					.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
				End If

				FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
				If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
				Else
					.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, DAL.Silos.Manufacturer.Fields.MANUFACTURERID, DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
				End If

				FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, False, Nothing, Nothing)
				If Not FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM)
				Else
					.CriticalFailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Data, DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYID, DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYNAME)
				End If

				If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.IsNotPendingTransferFilterCheckBox.IsChecked = False
				End If

				' Asset models are listed only for the selected asset type; with no type, the
				' model filter is cleared and made read-only so no model is kept without its type.
				If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					' Get Filter CacheItem//
					FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
					If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
					Else
						.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable

					End If

				Else
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

				End If

				' Service contracts are listed for the selected asset type and consignment client
				' together; if either is missing, the contract filter is cleared and made
				' read-only.
				If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
					If Not FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM)
					Else
						.CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
						.CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable

					End If

				Else
					.CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
					.CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

				End If

				' The current sales order selector button is available only once a consignment
				' client is chosen.
				If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					.CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Editable
				Else
					.CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

				End If

				CurrentSalesOrderIDFilterSelector_SetDisplayValue()

				' Events are re-enabled before the validity check, and the filter button is shown
				' only when Filters_IsValid passes.
				WFSV.IsSuppressEvents = False

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If

			End With

		End Sub

		''' <summary>
		''' True only when the client, location, asset status and asset type filters all have a
		''' value. In VB, Not binds after IsNot, so each test reads Not (x IsNot Nothing), which
		''' means x is empty. Once those four pass, Filters_IsSelected returns True at its first
		''' test.
		''' </summary>
		Function Filters_IsValid() As Boolean

			With _cfg.Fields
				If Not .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return False
				ElseIf Not .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return False
				ElseIf Not .FilterAssetStatusIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return False
				ElseIf Not .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return False
				ElseIf Not Filters_IsSelected() Then
					Return False
				Else
					Return True
				End If
			End With

		End Function

		''' <summary>
		''' True when any filter holds a value, checked in the order below; the check box counts
		''' only when ticked.
		''' </summary>
		Function Filters_IsSelected() As Boolean

			With _cfg.Fields
				If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					Return True
				ElseIf .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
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
				Else
					Return False
				End If
			End With

		End Function

		''' <summary>
		''' Shows the full name of the sales order chosen in the CurrentSalesOrderID filter by
		''' looking that id up through SalesOrder_Search and taking the first row's name. An empty
		''' result or no id clears the display, and a failed lookup throws ScreenDataException.
		''' </summary>
		Public Sub CurrentSalesOrderIDFilterSelector_SetDisplayValue()
			With _cfg.Fields
				If .CurrentSalesOrderID IsNot Nothing Then
					Dim cr = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .CurrentSalesOrderID, False, False, False, False)
					If Not cr.Success Then
						Throw New ScreenDataException(cr)
					Else
						If Not cr.IsEmpty Then
							.CurrentSalesOrderIDFilterSelector.Value = cr.Data.Rows.Item(0).Field(Of String)(DAL.Silos.SalesOrder_Search.Fields.SalesOrderFullName)
						Else
							.CurrentSalesOrderIDFilterSelector.Value = Nothing
						End If
					End If
				Else
					.CurrentSalesOrderIDFilterSelector.Value = Nothing
				End If
			End With
		End Sub

#End Region

#End Region

		''' <summary>
		''' Returns the name RefreshControls copied from the sales order; on the first pass with no
		''' order, that is Nothing.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.SalesOrderFullName
		End Function

#Region " Grid Save "

		''' <summary>
		''' Sends each changed, non-deleted row to SalesOrderTransferLine_Add one at a time, and a
		''' failure does not stop the loop. Each failed row gets its error text and flag set, and a
		''' copy is kept in Grid.ErrorData for the next Refresh_Grid to merge back onto the grid.
		''' Nothing is sent when the grid is not dirty, and the result is whatever Grid.IsSuccess
		''' reports after the counts are updated.
		''' </summary>
		Function Grid_Save() As Boolean
			With _cfg.Fields
				If .Grid.IsDirty Then
					' Counts are reset first so that ErrorCount and SuccessCount describe this
					' save alone.
					.Grid.ResetCounts()

					Dim changedRows = From changedRow In .Grid.Data Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow

					For Each changedRow In changedRows
						Dim pr As ProcResult
						' Uses the row's own SalesOrderID (the transfer order the list was read for) and
						' SalesOrderLineID.
						pr = APSV.DataLayer.SalesOrderTransferLine_Add.Execute(changedRow.Field(Of Integer?)(DAL.Silos.SalesOrderLine_ServiceContractTransferList.Fields.SalesOrderID), changedRow.Field(Of Integer?)(DAL.Silos.SalesOrderLine_ServiceContractTransferList.Fields.SalesOrderLineID))
						If Not pr.Success Then
							' Every failure is shown on its own row, but only non-validation
							' failures are logged.
							If pr.IsNotValidation Then
								MainForm.LogScreenProcResultError(pr)
							End If
							changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage())
							changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							' Clone copies the column layout without any rows, so ErrorData is
							' created on the first failure with the grid data's columns and is
							' then filled by ImportRow.
							If .Grid.ErrorData Is Nothing Then
								.Grid.ErrorData = .Grid.Data.Clone
							End If
							.Grid.ErrorData.ImportRow(changedRow)
							.Grid.ErrorCount += 1
						Else
							.Grid.SuccessCount += 1
						End If
					Next
				End If

				Return .Grid.IsSuccess
			End With
		End Function

#End Region

	End Class
End Namespace
