' Moves stock location data between the data layer and the dialog's fields. RefreshControls clears
' the fields on first load and takes the location ID from the spawn parameters. It then loads that
' location's row into SCREENDATA.CacheItem and copies its type ID and names into the fields. Event
' suppression lasts the whole refresh and is lifted on every exit path.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Namespace StockLocation_Move.Editor
Public Class DataBinder

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set back to False after each completed refresh; Configuration.Refresh reloads the
		''' controls when it is True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub
		''' <summary>
		''' A failed lookup, or a result that is not a single row, raises ScreenDataException;
		''' without an ID the cache is cleared instead.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .StockLocationID IsNot Nothing Then
					Dim cacheItem = APSV.DataLayer.StockLocation_SimpleList.Get(stockLocationID:=.StockLocationID)
					If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem)
					If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub
		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True

				' On first load every field is cleared before the ID is taken from the spawn
				' parameters, so no value from an earlier showing remains.
				If Not _cfg.IsInitialised Then
					.StockLocationID = Nothing
					.StockLocationTypeID = Nothing
					.ParentStockLocationNameTextBox.Value = Nothing
					.StockLocationTypeNameTextBox.Value = Nothing
					.CurrentHandlingUnitStockLocationNameTextBox.Value = Nothing
					.CurrentLocationNameTextBox.Value = Nothing
					.CurrentStockLocationStockLocationNameTextBox.Value = Nothing
					.StockLocationNameTextBox.Value = Nothing
					.StockLocationID = _cfg.SpawnParameters.StockLocationID
				End If

				Try
					LoadScreenData()
				Catch
					' Suppression is lifted before rethrowing so a load failure does not leave
					' events disabled.
					WFSV.IsSuppressEvents = False
					Throw
				End Try

				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Each value is copied only when an ID exists, because CacheItem is Nothing
				' otherwise.
				If .StockLocationID IsNot Nothing Then .StockLocationTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID)
				If .StockLocationID IsNot Nothing Then .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
				If .StockLocationID IsNot Nothing Then .StockLocationTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)
				If .StockLocationID IsNot Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
				If .StockLocationID Is Nothing Then
					If .StockLocationID IsNot Nothing Then .StockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_SimpleList.Get(stockLocationID:=.StockLocationID).GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
				End If

				' A name with no ID can only be left from an earlier refresh, because first load
				' clears the box. It is then checked by the custom validation method, and any
				' message is shown to the user.
				If .StockLocationID Is Nothing AndAlso .StockLocationNameTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If

				WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub
		Public Sub SetControlInitialValues()

		End Sub
		''' <summary>
		''' Collects error messages, shows them in one message box joined by line breaks, and
		''' returns True only when there are none.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			Dim errors As New List(Of String)
			With _cfg.Fields

			End With
			If errors.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
			Return errors.Count = 0
		End Function

	End Class
End Namespace
