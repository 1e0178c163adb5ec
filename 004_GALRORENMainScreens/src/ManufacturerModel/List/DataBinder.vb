' Loads, filters, validates and saves the manufacturer-model list grid, reaching every control
' through the Fields of the screen configuration. Refresh_Grid fills the grid's combo lookups,
' fetches rows for the current filter selections and merges back any rows that failed on the
' previous save. Grid_Save sends deletes first and then changed rows, copying each failure into
' the grid's ErrorData so that the next Refresh_Grid can show it. RefreshMainFilters rebuilds the
' filter combo boxes while events are suppressed, then uses Filters_IsValid to show or hide the
' filter button. A failed data load raises ScreenDataException, and Refresh_Grid turns that into
' an abort-and-close of the screen.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI


Imports GALROREN.Main.Screens.ManufacturerModel.List
Imports GALROREN.Common


Namespace ManufacturerModel.List

	Public Class DataBinder

		''' <summary>
		''' Screen configuration shared by every method here. It supplies Fields, spawn parameters,
		''' the initialised and abort state, and the DataBinder instance that RefreshMainFilters
		''' calls back into.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Private _IsDirty As Boolean = False
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set
				_IsDirty = Value
			End Set
		End Property

#Region "CONSTRUCTOR"

		''' <summary>
		''' The configuration must already expose Fields, because each method dereferences
		''' _cfg.Fields straight away.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

#End Region


#Region "REFRESH (RELOAD) DATA METHODS"

		''' <summary>
		''' Reloads the grid for the selected filters and re-applies error rows kept by the last
		''' Grid_Save, so failed edits stay visible alongside the fresh server data.
		''' </summary>
		Public Sub Refresh_Grid()
			Dim f As Fields = _cfg.Fields

			Try

				RefreshGridCombos_Grid()
				RefreshGridCombos_Grid()

				' Arguments go in the order model, manufacturer, type, taken from the three filter
				' combos. A combo with no selection passes Nothing.
				Grid_DATA.CacheItem = APSV.DataLayer.ManufacturerModel.Get(f.AssetModelIDFilterComboBox.SelectedValue,
					f.ManufacturerIDFilterComboBox.SelectedValue,
					f.AssetTypeIDFilterComboBox.SelectedValue
				)

				' A failed fetch ends the method here; the catch below converts it into an abort
				' of the screen.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

				f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
				Dim dataTable As DataTable = Grid_DATA.CacheItem.Data
				'Need to force the warning column to show..
				dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Grid_Save picks rows through the ISDELETED and HASCHANGED flags, and failures
				' fill ERRORFLAG and ERRORTEXT. The defaults make fresh server rows start valid,
				' unchanged and error-free.
				dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Add the error rows
				If Not f.Grid.ErrorData Is Nothing Then
					Dim errRowMessages As New List(Of String)

					' Each row here is a copy of a row that failed during the last Grid_Save,
					' including its user edits and its error text.
					For Each errorRow As DataRow In f.Grid.ErrorData.Rows
						Dim ManufacturerModelID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ManufacturerModelID.ColumnName)

						' A non-null ID means the row existed on the server, so it is matched by
						' ID against the reloaded table.
						If ManufacturerModelID IsNot Nothing Then
							' If the record is now part of the new set, replace with new error row from server
							Dim newRow As DataRow = (From row As DataRow In dataTable.Rows.Cast(Of Object)() Where row.Field(Of Integer?)(Fields.Grid_Columns.ManufacturerModelID.ColumnName) = ManufacturerModelID).ToArray().FirstOrDefault()

							' No match means the row has left the result set, so only a message is
							' collected. The message takes the error text from its first '*'
							' onward, for example "ManufacturerModelID: 42" on one line followed
							' by that part of the text.
							If newRow Is Nothing Then
								Dim errMessage As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								errRowMessages.Add($"{Fields.Grid_Columns.ManufacturerModelID.ColumnName}: {ManufacturerModelID.Value}{vbCrLf}{errMessage.Substring(errMessage.IndexOf("*"c))}{vbCrLf}" & "")
							Else
								' Overwrites the fresh server values with the failed row's values,
								' so the user sees their own edit and its error flag instead of
								' the stored data.
								dataTable.Rows(dataTable.Rows.IndexOf(newRow)).ItemArray = errorRow.ItemArray
							End If
						Else
							' This is a failed insert - add new row with error info
							' As it's a new row we need to "create" a new row and import it from the previous error data
							Dim newRow As DataRow = dataTable.NewRow()
							newRow.ItemArray = errorRow.ItemArray
							' Failed inserts go to the top of the grid. Because each one is
							' inserted at index 0, error rows A then B end up displayed as B, A.
							dataTable.Rows.InsertAt(newRow, 0)
						End If
					Next

					' Were there any rows that could not be displayed due to the related parent row no longer existing?
					If errRowMessages.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
														$"Rows affected:{vbCrLf}{vbCrLf}" &
														String.Join(vbCrLf, errRowMessages.ToArray()))
					End If

					' The error button is disabled only while at least one error row reached the
					' grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so it is
					' disabled; 2 rows both unmatched gives 2 > 2 false, so it is invisible.
					If f.Grid.ErrorData.Rows.Count > errRowMessages.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
					End If

					' If we have at least one error, disable inserts and dirty the grid
					f.Grid.IsInsertable = False
					' Marking the grid dirty means the next Grid_Save resends the merged rows.
					f.Grid.IsDirty = True
				Else
					' Without pending errors the grid starts clean and new rows may be added.
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
					f.Grid.IsInsertable = True
					f.Grid.IsDirty = False
				End If

				' Cleared after merging so a later refresh does not apply the same errors twice;
				' Grid_Save builds a new set when a save fails.
				f.Grid.ErrorData = Nothing

				f.Grid.RefreshGrid(dataTable, Nothing)
				' Permissions are applied after binding so that the error-button column's design
				' permission set above takes effect.
				f.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' ScreenDataException carries the parameter text and the user message; any other
				' exception is passed on without them.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs after either catch, so the critical-error handling happens once whichever
				' exception set the abort flag.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Loads the three lookup lists behind the grid's combo columns into Grid_DATA. The first
		''' failed load throws, and the lists after it are not refreshed.
		''' </summary>
		Private Sub RefreshGridCombos_Grid()
			Dim f As Fields = _cfg.Fields

			Grid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
			If Not Grid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.AssetTypeID_CACHEITEM)
			f.Grid.SetComboData(Fields.Grid_Columns.AssetTypeID, Grid_DATA.AssetTypeID_CACHEITEM?.Data)

			Grid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get
			If Not Grid_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.AssetModelID_CACHEITEM)
			f.Grid.SetComboData(Fields.Grid_Columns.AssetModelID, Grid_DATA.AssetModelID_CACHEITEM?.Data)

			Grid_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get
			If Not Grid_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ManufacturerID_CACHEITEM)
			f.Grid.SetComboData(Fields.Grid_Columns.ManufacturerID, Grid_DATA.ManufacturerID_CACHEITEM?.Data)

		End Sub

		''' <summary>
		''' Rebuilds the filter combos. On the first load it also applies any values passed in
		''' through the spawn parameters.
		''' </summary>
		Public Sub RefreshMainFilters()

			Dim f As Fields = _cfg.Fields

			' Stops change handlers from firing while selections and data sources are reset. The
			' Finally restores events even when a load throws.
			WFSV.IsSuppressEvents = True
			Try

			' Before initialisation the selections are cleared, so only spawn values, if any, end
			' up selected.
			If Not _cfg.IsInitialised Then
				f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				f.AssetModelIDFilterComboBox.SelectedValue = Nothing
				f.ManufacturerIDFilterComboBox.SelectedValue = Nothing
			End If

			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
			If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
			f.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)
			' Spawn values are applied only before initialisation, so later refreshes keep the
			' user's choices.
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				f.AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
			End If

			FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get
			If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
			f.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

			' Asset Model combo box is dependant upon the Asset Type value - if one is selected, refresh and show Asset Models for selected Asset Type
			If f.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
				' Model choices are limited to the selected asset type, which is passed as the
				' second argument while the first is left out.
				FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(, f.AssetTypeIDFilterComboBox.SelectedValue)
				If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
				f.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
				If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
					f.AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
				End If
				f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
			Else
				f.AssetModelIDFilterComboBox.SelectedValue = Nothing
				' With no asset type chosen there is no model list to offer, so the model filter
				' is emptied and disabled.
				f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
			End If

			Finally
				WFSV.IsSuppressEvents = False
			End Try

			' Evaluated after events are restored. The filter button is shown only when at least
			' one filter is chosen.
			If _cfg.DataBinder.Filters_IsValid() Then
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
			End If
		End Sub

#End Region

#Region "VALIDATION METHODS"

		''' <summary>
		''' Delegates to Filters_IsSelected, which also updates the validation label as a side
		''' effect.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Dim f As Fields = _cfg.Fields

			Return Filters_IsSelected()


		End Function

		Public Function Filters_IsSelected() As Boolean
			Dim f As Fields = _cfg.Fields


			' The label is cleared first so that it shows text only when this method returns
			' False.
			f.Filter_ValidationLabel.Caption = ""

			' A single non-null selection in any of the three combos is enough. They are checked
			' in the order type, model, manufacturer.
			If f.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			End If


			If f.AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			End If


			If f.ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			End If


			f.Filter_ValidationLabel.Caption = "Please select at least one filter"
			Return False
		End Function

#End Region

#Region "SAVE METHODS"

		''' <summary>
		''' Returns f.Grid.IsSuccess. When the grid is not dirty nothing is sent and the counts are
		''' left as they were.
		''' </summary>
		Public Function Grid_Save() As Boolean
			Dim f As Fields = _cfg.Fields
			Dim result As ProcResult

			If f.Grid.IsDirty Then
				' Counts are reset so that IsSuccess reflects only this save.
				f.Grid.ResetCounts()

				'Do Deletes
				For Each deletedRow As DataRow In From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row
					' Deletes run before saves, and a deleted row is excluded from the save loop
					' even if it also changed.
					result = APSV.DataLayer.ManufacturerModel.Delete(deletedRow.Field(Of Integer?)(Silos.ManufacturerModel.Fields.MANUFACTURERMODELID))
					If Not result.Success Then
						' Only non-validation failures are logged; validation failures reach the
						' user through the row's error text.
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' ErrorData is created on the first failure as an empty copy of the grid's
						' schema. Refresh_Grid later merges it back and clears it.
						If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
						f.Grid.ErrorData.ImportRow(deletedRow)
						f.Grid.ErrorCount += 1
					Else
						f.Grid.SuccessCount += 1
					End If
				Next

				' A row whose ISDELETED is null is skipped here, because comparing Nothing with
				' False does not yield True.
				For Each changedRow As DataRow In From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row
					result = APSV.DataLayer.ManufacturerModel.Save(changedRow.Field(Of Integer?)(Silos.ManufacturerModel.Fields.ASSETMODELID),
										   changedRow.Field(Of Integer?)(Silos.ManufacturerModel.Fields.MANUFACTURERID),
										   changedRow.Field(Of Integer?)(Silos.ManufacturerModel.Fields.MANUFACTURERMODELID)
						 )
					If Not result.Success Then
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
						f.Grid.ErrorData.ImportRow(changedRow)
						f.Grid.ErrorCount += 1
					Else
						f.Grid.SuccessCount += 1
					End If
				Next

			End If

			Return f.Grid.IsSuccess

		End Function

#End Region

	End Class
End Namespace
