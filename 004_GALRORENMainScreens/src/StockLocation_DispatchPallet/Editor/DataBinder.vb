' Moves one dispatch pallet record between the editor's fields in _cfg.Fields and the data layer.
' RefreshControls fills the fields either from the cached row in SCREENDATA.CacheItem when
' StockLocationID is set, or from the spawn parameters for a new record that is not yet
' initialised, and reloads the location list each time. Main_PreSave checks the layer count and
' Main_Save runs the add procedure, keeping the returned ID in StockLocationID so later refreshes
' read it as an existing record.
Imports GALROREN.Common
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace StockLocation_DispatchPallet.Editor

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Private _IsDirty As Boolean
		''' <summary>
		''' Only ever set False in this class: by the constructor, at the end of a refresh that runs
		''' to completion, and after a successful save.
		''' </summary>
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(ByVal value As Boolean)
				_IsDirty = value
			End Set
		End Property


		Public Sub New(ByVal configuration As Configuration)
			IsDirty = False
			_cfg = configuration
			IsDirty = False
		End Sub

		Private Sub LoadScreenData()
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Stops handlers from reacting while values are assigned in code; the Finally
				' restores it even when an exception is thrown.
				WFSV.IsSuppressEvents = True
				Try

				' Clears IDs and controls before the first load.
				If Not _cfg.IsInitialised Then
					.DispatchOrderID = Nothing
					.StockLocationID = Nothing
					.LayerCountTextBox.Value = Nothing
					.LocationIDComboBox.SelectedValue = Nothing
					.ParentStockLocationNameTextBox.Value = Nothing
				End If

				LoadScreenData()

				' The Finally below re-enables events on the early exit too.
				If _cfg.IsAbortAndClose Then
					Exit Sub
				End If

				' A set StockLocationID means the values come from the cached row. A null
				' StockLocationID before initialisation means they come from the spawn parameters.
				' A null StockLocationID after initialisation leaves them unchanged. For example,
				' a new pallet spawned with DispatchOrderID 5 gets 5 and an empty layer count.
				If .StockLocationID IsNot Nothing Then
					.DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockLocation_DispatchPallet.Fields.DispatchOrderID, True)
				End If
				If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
				End If
				If .StockLocationID IsNot Nothing Then
					.LayerCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockLocation_DispatchPallet.Fields.LayerCount, True)
				End If
				' Re-fetched on every refresh, replacing the earlier cache item. A failure throws,
				' skipping the IsDirty reset below.
				SCREENDATA.LocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
				If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
				.LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LocationID, Common.DAL.Silos.Location.Fields.LocationName)
				If .StockLocationID IsNot Nothing Then
					.LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockLocation_DispatchPallet.Fields.LocationID, True)
				End If
				If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
				End If
				If .StockLocationID IsNot Nothing Then
					.ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_DispatchPallet.Fields.ParentStockLocationName, True)
				End If

				Finally
					WFSV.IsSuppressEvents = False
				End Try
				' Not reached on the abort exit or after a throw.
				IsDirty = False


			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim invalidMessages As New List(Of String)
				' An empty layer count passes. With MinValue 1 and value 0, the message cites
				' "(1)" and the function returns False.
				If .LayerCountTextBox.Value IsNot Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then invalidMessages.Add($"* No of Layers is less than the minimum value ({.LayerCountTextBox.MinValue})")
				If invalidMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, invalidMessages), False)
				Return invalidMessages.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' The current StockLocationID is passed as well, and is Nothing for a new record.
				Dim SaveResult As ProcResult = APSV.DataLayer.StockLocation_AddDispatchPallet.Execute(.DispatchOrderID, DirectCast(.LayerCountTextBox.Value, Integer?), .LocationIDComboBox.SelectedValue, CStr(.ParentStockLocationNameTextBox.Value), .StockLocationID, Nothing)
				If SaveResult.Success Then
					.StockLocationID = SaveResult.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but the user message is shown on
					' every failure.
					If SaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(SaveResult)
					MessageBoxHelper.ShowOK(SaveResult.UserErrorMessage(Nothing, Nothing), False)
				End If
				' Copied from the result whether the save succeeded or not.
				_cfg.HasRowVersionValidation = SaveResult.HasRowVersionValidation
				Return SaveResult.Success
			End With
		End Function

	End Class

End Namespace
