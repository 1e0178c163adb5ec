' Loads, filters and saves the client price list for one screen, working through the configuration
' object passed to the constructor. RefreshMainFilters resets and fills the filter controls,
' applying spawn parameters on first load, and shows the filter button only when Filters_IsValid
' passes. Refresh_Grid queries data with the current filter values and merges rows that failed an
' earlier save back into the result. Grid_Save writes changed rows and copies any failures into
' the grid's error table. That error table carries state from one save to the next refresh:
' Grid_Save fills it, and Refresh_Grid consumes it and then sets it to Nothing.
Imports System.Data.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Data
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientPrice.List
Public Class DataBinder

#Region "  Members  "

	Private ReadOnly _cfg As Configuration

#End Region  ' Members

#Region "  Properties  "

	Public Property IsDirty As Boolean = False

#End Region  ' Properties

#Region "  Initialisation  "

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

#End Region  ' Initialisation

#Region "  Grid  "

	Public Sub Refresh_Grid()
		With _cfg.Fields
			Try

				' Get grid data:
				'---------------
				Grid_DATA.CacheItem = APSV.DataLayer.ClientPrice_List.Get(clientid:=.ClientIDFilterComboBox.SelectedValue, assettypeid:=.AssetTypeIDFilterComboBox.SelectedValue, invoicelinetypeid:=.InvoiceLineTypeIDFilterComboBox.SelectedValue, smartmetergroupid:=.SmartMeterGroupIDFilterComboBox.SelectedValue, hazardgroupid:=.HazardGroupIDFilterComboBox.SelectedValue, assetmodelid:=.AssetModelIDFilterComboBox.SelectedValue, fromdate:=.FromDateFilterDatePicker.Value, hasclientpriceitem:=.HasClientPriceItemFilterCheckBox.IsChecked.Value, hasnoclientpriceitem:=.HasNoClientPriceItemFilterCheckBox.IsChecked.Value)
				' A failed fetch throws here, and the catch below aborts and closes the screen.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

				' Fetch grid data:
				'-----------------
				.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Modifiable
				Dim gridData As DataTable = Grid_DATA.CacheItem.Data

				' Add default cols 
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If .Grid.ErrorData IsNot Nothing Then

					' If there are grid errors, merge these with the new data table
					'	Merge changed rows from the error data table, back into the grid data based on whether key field values have been populated
					'	If not populated in existing data table, insert the changed rows at the top of the data table

					Dim unreferencedErrorRows As New List(Of String)
					' An error row with a ClientPriceID replaces the matching fresh row, or is
					' listed for the message if no match exists. An error row without an ID, which
					' has never been saved, is inserted at the top.
					For Each errorRow As DataRow In .Grid.ErrorData.Rows
						Dim ClientPriceID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceID.ColumnName)

						'	Check whether there is a matching row in the grid data and insert there or at the top of the table
						If ClientPriceID IsNot Nothing Then
							Dim matchingRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceID.ColumnName) = ClientPriceID Select row
							If Not matchingRows.Any Then
								Dim errortext As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the text from the first "*" onwards is kept. For example,
								' "Row 4 *Price required" is reported as "*Price required".
								unreferencedErrorRows.Add($"{Fields.Grid_Columns.ClientPriceID.ColumnName}: {ClientPriceID}{ControlChars.NewLine}{errortext.Substring(errortext.IndexOf("*"c)) & ControlChars.NewLine}")
							Else
								' The whole row is overwritten, including its error flag and text,
								' so the user's failed edits replace the values just fetched.
								gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
							End If
						Else
							Dim newRow As DataRow = gridData.NewRow
							newRow.ItemArray = errorRow.ItemArray
							gridData.Rows.InsertAt(newRow, 0)
						End If

					Next

					If unreferencedErrorRows.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine}{ControlChars.NewLine}Rows affected:{ControlChars.NewLine}{ControlChars.NewLine}{String.Join(ControlChars.NewLine, unreferencedErrorRows.ToArray())}")
					End If

					'	may not be necessary to force saving screen to continue
					If .Grid.ErrorData.Rows.Count > unreferencedErrorRows.Count Then
						' The error button is enabled when at least one error row reached the
						' grid. For example, 3 error rows with 1 unreferenced gives 3 > 1, so the
						' button is enabled; 2 rows with 2 unreferenced hides it. Rows inserted
						' without an ID count as reaching the grid.
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					' The grid is marked dirty so that the merged error rows are saved again by
					' the next Grid_Save.
					.Grid.IsDirty = True

				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					.Grid.IsDirty = False
				End If

				'	clear the error table for a fresh start - merged data will remain on data table
				.Grid.ErrorData = Nothing

				' The merged table is bound to the grid, then the Modifiable permission set before
				' the merge is applied.
				.Grid.RefreshGrid(gridData)
				.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' A ScreenDataException carries parameter text and a user message through to the
				' abort. The Finally block then reports a critical error after either catch.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End With
	End Sub

#End Region  ' Grid

#Region "  Filters  "

	Public Sub RefreshMainFilters()
		With _cfg.Fields
			' Events are suppressed while controls are set in code, so change handlers do not fire
			' for each assignment. The Finally block restores them even when a lookup fails, and
			' that exception then passes to the caller, because nothing here catches it.
			WFSV.IsSuppressEvents = True
			Try

			' On first load only, every filter is cleared before the defaults below are applied.
			If Not _cfg.IsInitialised Then
				.FromDateFilterDatePicker.Value = Nothing
				.ClientIDFilterComboBox.SelectedValue = Nothing
				.InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
				.HazardGroupIDFilterComboBox.SelectedValue = Nothing
				.AssetModelIDFilterComboBox.SelectedValue = Nothing
				.HasClientPriceItemFilterCheckBox.IsChecked = False
				.HasNoClientPriceItemFilterCheckBox.IsChecked = False
			End If

			'	Default date selection to TODAY or Parameter value
			If Not _cfg.IsInitialised Then
				' A spawned screen takes FromDate from the spawn parameters; otherwise the system
				' date is used.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.FromDateFilterDatePicker.Value = APSV.SysDate
				End If
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					.FromDateFilterDatePicker.Value = _cfg.SpawnParameters.FromDate
				End If
			End If


			' ClientID:
			FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
			If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)

			' Each combo is filled with its lookup table, value field and display field. On first
			' load, spawn values are applied only to the client and invoice line type filters.
			.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
			If Not _cfg.IsInitialised Then
				If _cfg.SpawnParameters.HasSpawnCallValue Then .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
			End If


			' InvoiceLineTypeID:
			FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get()
			If Not FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM)

			.InvoiceLineTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Data, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)
			If Not _cfg.IsInitialised Then
				If _cfg.SpawnParameters.HasSpawnCallValue Then .InvoiceLineTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceLineTypeID
			End If


			' AssetTypeID:
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
			If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)

			.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)


			' SmartMeterGroupID:
			FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = APSV.DataLayer.SmartMeterGroup.Get()
			If Not FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM)

			.SmartMeterGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Data, DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPID, DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPNAME)


			' HazardGroupID:
			FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = APSV.DataLayer.HazardGroup.Get()
			If Not FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM)

			.HazardGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Data, DAL.Silos.HazardGroup.Fields.HAZARDGROUPID, DAL.Silos.HazardGroup.Fields.HAZARDGROUPNAME)


			' AssetModelID:
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get()
			If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

			.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

			' Without spawn parameters, the defaults are "has item" ticked and "has no item"
			' unticked. A spawned screen keeps both unticked from the reset above.
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.HasClientPriceItemFilterCheckBox.IsChecked = True
				End If
			End If
			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					.HasNoClientPriceItemFilterCheckBox.IsChecked = False
				End If
			End If


			Finally
				WFSV.IsSuppressEvents = False
			End Try

			' Validity is checked after events are restored. An invalid filter set hides the
			' filter button instead of disabling it.
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modifiable
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
			End If

		End With
	End Sub

	''' <summary>
	''' Only the from date and the client are required. The date must also lie within the picker's
	''' MinValue and MaxValue, and every other filter may be left empty.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		With _cfg.Fields
			If Not .FromDateFilterDatePicker.Value.HasValue Then Return False
			If Not .ClientIDFilterComboBox.SelectedValue.HasValue Then Return False


			If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then Return False
			If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then Return False

			Return True
		End With
	End Function


#End Region  ' Filters

#Region "  Values Save  "

	''' <summary>
	''' Nothing is saved unless the grid is dirty. The counts are reset so that IsSuccess reflects
	''' only this pass. Only rows flagged as changed and not deleted are sent; a row whose flag is
	''' null fails the comparison and is skipped.
	''' </summary>
	Public Function Grid_Save() As Boolean
		With _cfg.Fields
			If .Grid.IsDirty Then
				.Grid.ResetCounts()

				'	Update/insert changed rows
				For Each changedRow As DataRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row)
					Dim ir As ProcResult

					' Nullable IDs are passed through as stored. A row that has never been saved
					' sends Nothing for its client price item ID.
					ir = APSV.DataLayer.ClientPriceItem.Save(clientprice:=changedRow.Field(Of Decimal?)(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICE),
															 clientpriceid:=changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEID),
															 clientpriceitemid:=changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEITEMID),
															 fromdate:=changedRow.Field(Of Date?)(DAL.Silos.ClientPrice_List.Fields.FROMDATE),
															 markuppercent:=changedRow.Field(Of Decimal?)(DAL.Silos.ClientPrice_List.Fields.MARKUPPERCENT),
															 clientid:=changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.CLIENTID),
															 invoicelinetypeid:=changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.INVOICELINETYPEID),
															 assettypeid:=changedRow.Field(Of Integer?)(DAL.Silos.ClientPrice_List.Fields.ASSETTYPEID))

					If Not ir.Success Then
						' Only non-validation failures are logged. Validation failures appear only
						' as the row's error text and flag.
						If ir.IsNotValidation Then
							MainForm.LogScreenProcResultError(ir)
						End If

						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, ir.UserErrorMessage())
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						' The error table is created on the first failure as an empty copy of the
						' grid's schema. ImportRow then copies the row with its error flag and
						' text, so Refresh_Grid can merge it back.
						If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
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


#End Region  ' Values Save


End Class

End Namespace
