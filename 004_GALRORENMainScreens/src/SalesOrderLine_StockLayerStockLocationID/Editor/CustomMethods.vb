' Code-behind for an editor that records which stock cage and layer an asset goes into.
' PostInitialise wires the Enter-key handlers and loads a suggested cage for the asset. The
' cage-name validation and the Add Stock Cage button both refill the suggested-cage fields through
' SetSuggestedStockLocationName, which then calls RefreshState. NextScreenNavigation picks the
' screen to open after saving. Every method reads and writes the shared Fields of the injected
' configuration.
Option Explicit On
Option Strict On

Imports GALROREN.Common

Namespace SalesOrderLine_StockLayerStockLocationID.Editor

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		''' <summary>
		''' Holds the screen's fields, business logic, data binder and spawn parameters; all methods
		''' work through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As Common.Structures.ICustomMethodResult
			Dim existingSLSL_Result As Common.Structures.ICustomMethodResult
			Dim f = _cfg.Fields

			' Each handler is removed before it is added, so running PostInitialise more than once
			' still leaves one subscription per event. Removing a handler that was never attached
			' does nothing.
			RemoveHandler f.AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
			AddHandler f.AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

			RemoveHandler f.StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
			AddHandler f.StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

			' Enter in the layer box tries to save rather than moving focus like the two boxes
			' above.
			RemoveHandler f.StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
			AddHandler f.StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

			' With no asset there is nothing to look up, so the suggestion boxes are only cleared.
			' A failed lookup is returned as the result and skips the success value.
			If (f.AssetID IsNot Nothing) Then
				Dim existingSLSL = SetSuggestedStockLocationName(Nothing, Nothing)
				If existingSLSL.Success Then
				Else
					existingSLSL_Result = existingSLSL
					GoTo PostInitialise_Exit
				End If
			Else
				f.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
				f.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
			End If

			existingSLSL_Result = New Common.Structures.CustomMethodSuccess()
PostInitialise_Exit:
			Return existingSLSL_Result
		End Function

		''' <summary>
		''' Acts only when IsGasRegulator is True and a cage name is entered. No matching cage
		''' changes nothing, and more than one match is an error. With exactly one match, a cage
		''' that is not internal gets layer 1 and is saved at once; an internal cage has its layer
		''' cleared so the user must type one.
		''' </summary>
		Friend Function StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
			Dim f = _cfg.Fields
			Dim r As Boolean?

			If (f.IsGasRegulator Is Nothing OrElse f.IsGasRegulator = True) Then
				If (f.StockCageStockLocationNameTextBox.Value IsNot Nothing AndAlso f.IsGasRegulator IsNot Nothing) Then
					Dim existingStockLocation = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.Get(CStr(f.StockCageStockLocationNameTextBox.Value), Nothing)
					If Not existingStockLocation.Success Then Return New Common.Structures.CustomMethodError(existingStockLocation)
					If (Not existingStockLocation.IsEmpty AndAlso Not existingStockLocation.IsSingleRow) Then
						Return New Common.Structures.CustomMethodSingleRowDataError(existingStockLocation, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "StockCageStockLocationNameTextBox_Validated")
					ElseIf (Not existingStockLocation.IsEmpty) Then
						f.StockCageStockLocationName_IsInternal = existingStockLocation.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.StockLocation_StockCageSearch.Fields.IsInternal)

						' RefreshState runs after IsInternal is stored, so the screen state
						' reflects the new value before the layer is set or the save starts.
						_cfg.BusinessLogic.RefreshState()

						r = Not (f.StockCageStockLocationName_IsInternal)
						If (r) Then
							f.StockLayerStockLocationNameTextBox.Value = 1
							_cfg.BusinessLogic.MainSaveButton_Click(sender, e)
						Else
							f.StockLayerStockLocationNameTextBox.Value = Nothing
						End If
					End If
				End If
			End If

			Return New Common.Structures.CustomMethodSuccess()
		End Function

		''' <summary>
		''' Asks for the suggested cage by asset and check-in photo flag. One row fills the
		''' suggested ID, name, parent location and layer count. No rows clears them, with the layer
		''' count set to 1 for a gas regulator and blank otherwise. More than one row is an error.
		''' Error results return before RefreshState.
		''' </summary>
		Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
			Dim f = _cfg.Fields
			Dim sbr = Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(f.AssetID, f.HasCheckInPhoto.Value, Nothing, Nothing)
			If (Not sbr.Success) Then
				Return New Common.Structures.CustomMethodError(sbr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "SetSuggestedStockLocationName")
			ElseIf (Not sbr.IsEmpty AndAlso Not sbr.IsSingleRow) Then
				Return New Common.Structures.CustomMethodSingleRowDataError(sbr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "SetSuggestedStockLocationName")
			ElseIf (Not sbr.IsEmpty) Then
				f.SuggestedStockCageStockLocationID = sbr.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.StockCageStockLocationID)
				f.SuggestedStockCageStockLocationNameTextBox.Value = sbr.Data.Rows.Item(0).Field(Of String)(Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.StockCageStockLocationName)
				f.SuggestedParentStockLocationFullNameTextBox.Value = sbr.Data.Rows.Item(0).Field(Of String)(Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.ParentStockLocationFullName)
				f.LayerCountTextBox.Value = sbr.Data.Rows.Item(0).Field(Of Integer?)(Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.LayerCount)
			Else
				f.SuggestedStockCageStockLocationID = Nothing
				f.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
				f.SuggestedParentStockLocationFullNameTextBox.Value = Nothing

				If (f.IsGasRegulator) Then
					f.LayerCountTextBox.Value = 1
				Else
					f.LayerCountTextBox.Value = Nothing
				End If
			End If

			_cfg.BusinessLogic.RefreshState()

			Return New Common.Structures.CustomMethodSuccess()
		End Function

		''' <summary>
		''' Only creates a cage when no cage is suggested. For example, with both parent location
		''' and layer count blank, the user sees two bulleted lines and the method returns Cancel
		''' without calling the database.
		''' </summary>
		Friend Function Main_AddStockCageButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
			Dim f = _cfg.Fields
			Dim message As String

			message = Nothing

			If (f.SuggestedStockCageStockLocationID Is Nothing) Then
				If (f.SuggestedParentStockLocationFullNameTextBox.Value Is Nothing) Then message = "* 'Stock Location/Handling Unit'" & vbNewLine
				If (f.LayerCountTextBox.Value Is Nothing) Then message += "* 'No of Layers'"

				If (message IsNot Nothing) Then
					message = "Please enter the following information for the new Stock Cage:" & vbNewLine & message
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message, False)
					Return New Common.Structures.CustomMethodCancel()
				End If

				' The cage is generated from the asset, photo flag, layer count, location and the
				' typed parent location name.
				Dim spr = Common.Helpers.APSV.DataLayer.StockLocation_GenerateStockCage.Execute(f.AssetID, Nothing, Nothing, Nothing, Nothing, f.HasCheckInPhoto.Value, DirectCast(f.LayerCountTextBox.Value, Integer?), f.LocationID, CStr(f.SuggestedParentStockLocationFullNameTextBox.Value), Nothing, Nothing, Nothing, Nothing, Nothing)
				' The suggestion is queried again before the outcome is checked, so a newly
				' created cage, or one that already existed, becomes the suggested cage used
				' below.
				Dim tempResult = SetSuggestedStockLocationName(sender, e)
				If (Not tempResult.Success) Then Return tempResult
				If (Not spr.Success) Then
					' A duplicate-key failure is read through the refreshed suggestion. If a
					' matching cage now exists, the user is told to use it; if not, a generic
					' retry message is returned. Other failures return the full database error.
					If (spr.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'")) Then
						If (f.SuggestedStockCageStockLocationID Is Nothing) Then
							message = "An error occurred while" & " creating a new Stock Cage. Please try again"
							Return New Common.Structures.CustomMethodError(message)
						Else
							message = "An existing Stock Cage was found which matches your requirements. Please use this Suggested Stock Cage instead"
							Return New Common.Structures.CustomMethodError(message)
						End If
					Else
						Return New Common.Structures.CustomMethodError(spr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "Main_AddStockCageButton_Click")
					End If
				Else
					If (f.SuggestedStockCageStockLocationID IsNot Nothing) Then
						' On success, a label is printed for the cage the refreshed lookup now
						' suggests.
						RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom.Report(f.SuggestedStockCageStockLocationID, Nothing), Nothing)
					End If
				End If
			End If

			Return New Common.Structures.CustomMethodSuccess()
		End Function

		''' <summary>
		''' Label priority is conveyor, then dispatch layer, then the stock cage wording.
		''' </summary>
		Private Sub UpdateCaptions()
			With _cfg.Fields
				If (.IsConveyor = True) Then
					.StockLocationFullNameTextBox_Label.Caption = "Conveyor:"
				ElseIf (.IsDispatchLayer = True) Then
					.StockLocationFullNameTextBox_Label.Caption = "Current Dispatch Pallet & Layer:"
				Else
					.StockLocationFullNameTextBox_Label.Caption = "Current Stock Cage & Layer:"
				End If
			End With
		End Sub

		Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
			With _cfg.Fields
				' Pressing Enter saves only when the data binder reports unsaved changes, so Enter
				' on an unchanged screen does nothing.
				If (_cfg.DataBinder.IsDirty) Then .MainSaveButton.ButtonControl.PerformClick()
			End With
		End Sub

		Friend Function NextScreenNavigation(sender As Object, e As KeyEventArgs) As Common.Structures.ICustomMethodResult
			Dim f = _cfg.Fields

			' Both flags stay False when there is no delivery pallet or the pallet lookup returns
			' no row.
			Dim isTriageCheckInAndProcess As Boolean
			Dim isDeliveryPalletCheckedIn As Boolean

			If (f.DeliveryPalletStockLocationID IsNot Nothing) Then
				Dim spr = Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Get(f.DeliveryPalletStockLocationID, Nothing, Nothing)
				If (Not spr.Success) Then
					Return New Common.Structures.CustomMethodError(spr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "NextScreenNavigation")
				ElseIf (Not spr.IsEmpty) Then
					If (Not spr.IsSingleRow) Then
						Return New Common.Structures.CustomMethodSingleRowDataError(spr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_StockLayerStockLocationID.Editor\CustomMethods.vb", "NextScreenNavigation")
					Else
						isTriageCheckInAndProcess = spr.Data.Rows.Item(0).Field(Of Boolean)(Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.IsTriageCheckInAndProcess)
						isDeliveryPalletCheckedIn = spr.Data.Rows.Item(0).Field(Of Boolean)(Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.IsDeliveryPalletCheckedIn)
					End If
				End If
			End If

			' A required reverse-repair child asset opens the check-in editor as a dialog, passing
			' this asset instance as the parent. That editor closes on save unless this screen was
			' spawned for an asset service item.
			If (f.IsReverseRepairChildAssetReq = True) Then
				MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With _
				{
					.ConfigurationType = GetType(SalesOrderLine_CheckIn.Editor.Configuration),
					.SpawnParameters = New SalesOrderLine_CheckIn.Editor.SpawnParameters With _
					{
						.IsCloseOnSave = Not _cfg.SpawnParameters.IsAssetServiceItem,
						.SalesOrderMode_IsTriageCheckInAndProcess = isTriageCheckInAndProcess,
						.DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
						.ReverseRepairParentAssetInstanceID = _cfg.Fields.AssetInstanceID
					},
					.IsDialog = True
				}
			Else
				If (_cfg.SpawnParameters.IsAssetServiceItem) Then
					' For asset service items, a triage check-in whose pallet is not yet checked
					' in goes to the check-in details for that pallet. Any other case returns to
					' the asset service item details.
					If (isTriageCheckInAndProcess = True AndAlso isDeliveryPalletCheckedIn = False) Then
						MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With _
						{
							.ConfigurationType = GetType(SalesOrderLine_CheckIn.Details.Configuration),
							.SpawnParameters = New SalesOrderLine_CheckIn.Details.SpawnParameters With _
							{
								.DeliveryPalletStockLocationName = _cfg.Fields.DeliveryPalletStockLocationName
							}
						}
					Else
						MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With _
						{
							.ConfigurationType = GetType(AssetServiceItem.Details.Configuration),
							.SpawnParameters = New AssetServiceItem.Details.SpawnParameters
						}
					End If
				ElseIf (_cfg.SpawnParameters.IsCloseOnSave = False) Then
					MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With _
					{
						.ConfigurationType = GetType(Configuration),
						.SpawnParameters = New SpawnParameters,
						.IsDialog = True
					}
				End If
			End If

			Return New Common.Structures.CustomMethodSuccess()
		End Function

	End Class

End Namespace
