' Moves data between the stock-cage stocktake editor's controls and the data layer.
' RefreshControls fills the fields from the cached StocktakeStockLocation record when
' StocktakeStockLocationID has a value. Otherwise it fills them from the spawn parameters and the
' StockLocation_StockCage lookup, then loads the stocktake combo for the location and type.
' Main_PreSave and Main_Save are the save steps. IsDirty is cleared after each load and successful
' save, and Configuration.Refresh checks it to decide whether to reload.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Enumerations
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Settings

Namespace StocktakeStockLocation_StockCage.Editor

	Public Class DataBinder

#Region "Fields"
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

#End Region

#Region "Ctor"
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			Me.IsDirty = False
		End Sub

#End Region

#Region "SCREEN CACHEITEMS"

        Private Sub LoadScreenData()

				' none.
            
        End Sub


#End Region

#Region "RefreshControls"

		Public Sub RefreshControls()

			With _cfg.Fields
				' The suppress flag is set for the whole load and cleared before the abort return,
				' before the failed-lookup throw, and at the end.
				WFSV.IsSuppressEvents = True

				' Only the first load clears the IDs, so StocktakeStockLocationID is Nothing and
				' every new-entry branch below runs. Later reloads keep the current IDs.
				If Not _cfg.IsInitialised Then
					' Since refresh may be used to restore the data from a user cancel, use what's returned from the screen data

					.StockLocationID = Nothing
					.StocktakeStockLocationID = Nothing
					.StocktakeTypeID = Nothing
					.LocationID = Nothing
					.StockLocationNameTextBox.Value = Nothing
					.StocktakeIDComboBox.SelectedValue = Nothing

				End If

				' Load screen data cacheitems
				LoadScreenData()

				' Bail out if we have detected the screen has aborted
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				' Each value comes from the cached record for an existing entry, otherwise from
				' defaults or lookups. Example: a new entry spawned with StockLocationID 12 gets
				' StockLocationID 12 and the StockCageAssetWithResort type, and its LocationID and
				' name come from stock cage 12's record.
				If .StocktakeStockLocationID.HasValue Then .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKLOCATIONID, True)
				If Not .StocktakeStockLocationID.HasValue AndAlso Not _cfg.IsInitialised Then .StockLocationID = _cfg.SpawnParameters.StockLocationID
				If .StocktakeStockLocationID.HasValue Then .StocktakeTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKTAKETYPEID, True)
				If Not .StocktakeStockLocationID.HasValue AndAlso Not _cfg.IsInitialised Then .StocktakeTypeID = CInt(Common.DAL.Constants.Enums.StocktakeType.StockCageAssetWithResort)
				If .StocktakeStockLocationID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.LOCATIONID, True)
				If Not .StocktakeStockLocationID.HasValue AndAlso .StockLocationID.HasValue Then .LocationID = APSV.DataLayer.StockLocation_StockCage.Get(.StockLocationID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.LOCATIONID, True)
				If .StocktakeStockLocationID.HasValue Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME, True)
				If Not .StocktakeStockLocationID.HasValue AndAlso .StockLocationID.HasValue Then .StockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockLocationID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME, True)

				' The stocktake list needs both location and type. Without either, the combo is
				' made read-only and is not reloaded.
				If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
					.StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
					SCREENDATA.StocktakeIDComboBox_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
					' A failed list fetch throws ScreenDataException, which Configuration.Refresh
					' catches to abort and close the screen.
					If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then
					  WFSV.IsSuppressEvents = False
					  Throw New Common.Structures.ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)
					End If
					.StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Stocktake_SimpleList.Fields.STOCKTAKEID, GALROREN.Common.DAL.Silos.Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
				Else
					.StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' Selecting the saved stocktake comes after Initialize, so the value is matched
				' against the freshly loaded list.
				If .StocktakeStockLocationID.HasValue Then .StocktakeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKTAKEID, True)

				WFSV.IsSuppressEvents = False
				Me.IsDirty = False
			End With
		End Sub

#End Region

#Region "SetControlInitialValues"

		Public Sub SetControlInitialValues()

		End Sub

#End Region

#Region "PreSave"

		Public Function Main_PreSave() As Boolean

			With _cfg.Fields
				Dim errorList As New List(Of String)

				' Display Error list here.
				If errorList.Count > 0 Then
					Call RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)

				End If

				' Returns True exactly when no error was collected; any errors are shown together
				' in one box, one per line.
				Return (errorList.Count = 0)
			End With
		End Function

#End Region

#Region " Main Update "

		Public Function Main_Save() As Boolean
			Dim result As ProcResult
			With _cfg.Fields

				result = APSV.DataLayer.StocktakeStockLocation_StockCage.Save(
						.StocktakeIDComboBox.SelectedValue, 
						.StocktakeStockLocationID, 
						CStr(.StockLocationNameTextBox.Value)
				)

				If result.Success Then
					' Keeping the returned ID makes later RefreshControls calls take the
					' existing-record branches.
					.StocktakeStockLocationID = result.ReturnValue
					Me.IsDirty = False
				Else
					' Only non-validation failures are logged, but the user sees the error message
					' either way.
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result)
					End If
					Call RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success
			End With

		End Function

#End Region

	End Class

End Namespace
