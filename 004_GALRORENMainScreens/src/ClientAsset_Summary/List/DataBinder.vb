' Loads data-layer results into the screen controls held by the shared configuration: the filter
' combo boxes, three boolean flags for the selected client, and the summary grid.
' RefreshMainFilters fills the filter lists and sets the filter button's permission from
' Filters_IsValid. Refresh_Grid then queries the summary list with the four filter selections and
' merges any rows in the grid's ErrorData back into the fresh table before binding it.
' RefreshControls and RefreshTabDataChildFilters_GridTab re-read the client flags. Each fill sets
' WFSV.IsSuppressEvents to True while writing control values and back to False afterwards.
#Region "Imports Statements"
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
#End Region

Namespace ClientAsset_Summary.List


	' IMPORTANT: 
	' This file is GENERATED
	' DO NOT modify this file in any way as it will be lost when the files are next generated

	Public Class DataBinder

		''' <summary>
		''' Supplies the control fields, initialisation state, spawn parameters and abort handling
		''' that every method here reads.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub


		''' <summary>
		''' Before initialisation the three flags are forced to False. When a client is selected,
		''' each flag is read from that client's record. With no client selected, the flags keep
		''' their current values.
		''' </summary>
		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True	' Suppress all events during control values fill
				If Not _cfg.IsInitialised Then
					.HasClientAssetImport_TorviNo = False		' coerce control values to false before initialized
					.HasNoClientAssetImport_TorviNo = False		' coerce control values to false before initialized
					.IsTorviNo = False		' coerce control values to false before initialized
				End If
				' Each flag line issues its own Client.Get for the same ID, so one refresh makes
				' three lookups.
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .HasClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.HasClientAssetImport_TorviNo, True)
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .HasNoClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.HasNoClientAssetImport_TorviNo, True)
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .IsTorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.IsTorviNo, True)
				WFSV.IsSuppressEvents = False
				' Cleared last, so values loaded here are not counted as changes.
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		''' <summary>
		''' Any failure, whether a failed result or any other exception, ends in SetAbortAndClose,
		''' and the Finally block then reports a critical error.
		''' </summary>
		Public Sub Refresh_Grid()

			Try
				With _cfg.Fields
					Grid_DATA.CacheItem = APSV.DataLayer.ClientAsset_SummaryList.Get(
											.AssetModelIDFilterComboBox.SelectedValue,
											.AssetTypeIDFilterComboBox.SelectedValue,
											.ClientIDFilterComboBox.SelectedValue,
											.ManufacturerIDFilterComboBox.SelectedValue
											)
					' A failed result is thrown as a ScreenDataException, so the grid is left
					' untouched and the screen is aborted below.
					If Not Grid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

					.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

					Dim GridDataTable = Grid_DATA.CacheItem.Data

					' The five bookkeeping columns give fetched rows defaults: valid, not deleted,
					' unchanged, no error flag and empty error text. ItemArray copies below assign
					' by position, so ErrorData rows must share this extended column layout.
					GridDataTable.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					GridDataTable.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					GridDataTable.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					GridDataTable.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					GridDataTable.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' Each error row is matched to a fetched row by ClientID.
					If .Grid.ErrorData IsNot Nothing Then ' rows in error - display on the grid those rows ( based on Primary Key ) that still exist, list the others in an error message
						Dim errorList As New List(Of String)
						For Each row As DataRow In .Grid.ErrorData.Rows
							Dim CLIENTID = row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)
							If CLIENTID.HasValue Then
								' If several fetched rows share the ClientID, only the first match
								' is overwritten.
								Dim gridRow = From r As DataRow In GridDataTable.Rows Where r.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = CLIENTID Select r
								If Not gridRow.Any Then
									Dim rowmessage As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Only the text from the first asterisk onward is kept. For
									' example, "Save failed * Name in use" becomes "* Name in use"
									' after the ClientID line.
									errorList.Add($"{Fields.Grid_Columns.ClientID.ColumnName}: {CLIENTID}{vbCrLf}{rowmessage.Substring(rowmessage.IndexOf("*"c))}{vbCrLf}")
								Else
									' The whole matched row is replaced, so the error flag and
									' error text appear on the grid.
									GridDataTable.Rows(GridDataTable.Rows.IndexOf(gridRow(0))).ItemArray = row.ItemArray
								End If
							Else
								' An error row without a ClientID cannot be matched, so it is
								' inserted at the top of the grid.
								Dim newrow As DataRow = GridDataTable.NewRow()
								newrow.ItemArray = row.ItemArray
								GridDataTable.Rows.InsertAt(newrow, 0)
							End If
						Next
						If errorList.Count > 0 Then
							
							
							MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}", False)
							
						End If
		
						' Every error row either goes onto the grid or into errorList. For
						' example, 3 error rows with 1 unmatched gives 3 > 1, so the error button
						' is shown read-only. With 2 rows and both unmatched, 2 > 2 is false, so
						' the button is hidden.
						If .Grid.ErrorData.Rows.Count > errorList.Count Then ' rows in error displayed on the grid - show error button
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If

						' The grid is dirty whenever error rows were merged, and clean otherwise.
						.Grid.IsDirty = True

					Else

						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.Grid.IsDirty = False

					End If

					' ErrorData is cleared after use, so a later refresh does not merge the same
					' rows again.
					.Grid.ErrorData = Nothing

					.Grid.RefreshGrid(GridDataTable)

					' Permissions are reapplied after binding, because RuntimePermissionType and
					' the error button's permission were changed above.
					.Grid.ControlPermissions.ApplyPermissionType ' refresh the initial grid permisons

				End With
			Catch ex As GALROREN.Common.Structures.ScreenDataException
				' The exception's message, parameter text and user message are passed on for the
				' close-down.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' This runs after success as well as failure, but the critical error is raised
				' only when an abort was flagged.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' There is no Try here, so a failed list load throws out of this method to its caller.
		''' </summary>
		Public Sub RefreshMainFilters()

			With _cfg.Fields

				WFSV.IsSuppressEvents = True	' Suppress all events during control values fill
				' On the first fill, all four selections start empty before the lists are loaded.
				If Not _cfg.IsInitialised Then
					.ClientIDFilterComboBox.SelectedValue = Nothing
					.AssetTypeIDFilterComboBox.SelectedValue = Nothing
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					.ManufacturerIDFilterComboBox.SelectedValue = Nothing
				End If

				FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(
							Nothing,
							False,
							False,
							True,
							False,
							False,
							False,
							False,
							False,
							Nothing
							)
				If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
				.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Client_SimpleList.Fields.ClientID, Client_SimpleList.Fields.ClientName)
				' A client is preselected from the spawn parameters only on the first fill of a
				' spawned screen.
				If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID

				FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
				If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
				.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.AssetTypeID, AssetType_SimpleList.Fields.AssetTypeName)
				' Only a screen that was not spawned defaults the asset type to 0. A spawned
				' screen leaves it unselected, which makes the asset model combo read-only below.
				If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .AssetTypeIDFilterComboBox.SelectedValue = 0

				FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
				If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
				.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerName)

				' The asset model list is filtered by the selected asset type. With no type, the
				' model selection is cleared and the combo is made read-only.
				If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
					If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
					.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.AssetModelID, AssetModel_SimpleList.Fields.AssetModelName)
					.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
				End If

				' Events are re-enabled before the filter button's permission is set.
				WFSV.IsSuppressEvents = False
				' Filters_IsValid always returns True, so the filter button is always set to
				' Enabled.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If
			
			End With
		End Sub

		''' <summary>
		''' Uses the same three flag lookups as RefreshControls, but without the False defaults
		''' before initialisation and without clearing IsDirty.
		''' </summary>
		Public Sub RefreshTabDataChildFilters_GridTab()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True	' Suppress all events during control values fill
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .HasClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.HasClientAssetImport_TorviNo, True)
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .HasNoClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.HasNoClientAssetImport_TorviNo, True)
				If .ClientIDFilterComboBox.SelectedValue.HasValue Then .IsTorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)( GALROREN.Common.DAL.Silos.Client.Fields.IsTorviNo, True)
				WFSV.IsSuppressEvents = False
			End With
		End Sub

		''' <summary>
		''' Reads no fields and returns True unconditionally.
		''' </summary>
		Public Function Filters_IsValid() As Boolean

			With _cfg.Fields

			
				Return True
			
			End With
		End Function

	End Class

End Namespace
