' Handles the Stocktake details screen's save, cancel and grid-leave events, and runs its
' stocktake action functions against the data layer. Each grid save handler goes through the same
' steps: check for Full permission, save through the DataBinder, set or clear the grid's error
' message, call PostSave on partial success, then refresh either the whole screen or only that
' grid. PostSave and the Cancel, Complete and UndoCancel actions each run a data-layer procedure,
' then Stocktake_CalcTotals, then _cfg.Refresh, and return whether every step succeeded. All
' handlers share state only through _cfg.Fields and _cfg.DataBinder.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports System.Net.Http
Imports GALROREN.Common.Helpers


Namespace Stocktake.Details

	Partial Public Class BusinessLogic

#Region "Configuration"


#End Region 'Configuration


#Region "DataBinder"


#End Region 'DataBinder


#Region "Events"


		''' <summary>
		''' Saves only the main record, and only if Main_PreSave allows it. A successful Main_Save
		''' sets errorDetail, so PostSave recalculates totals, and the screen is then refreshed
		''' again because saveDetail stays True.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

			'The generic main save button is for when no other save button exists
			Dim saveDetail As Boolean = True
			Dim errorDetail As Boolean = False


			' Any permission below Full exits silently, with no message and nothing written.
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Return

			If Not _cfg.DataBinder.Main_PreSave() Then Return

			Dim savedMain As Boolean = _cfg.DataBinder.Main_Save()
			If savedMain Then errorDetail = True


			If errorDetail Then _cfg.BusinessLogic.PostSave()

			If savedMain And saveDetail Then _cfg.Refresh()

		End Sub

		''' <summary>
		''' Saves pending rows of the stock-location grid. The DataBinder's save result becomes
		''' saveDetail, which chooses between a full screen refresh and a refresh of this grid
		''' alone.
		''' </summary>
		Public Sub StocktakeStockLocationSaveButton_Click(sender As Object, e As EventArgs)

			Dim saveMain As Boolean = True
			Dim saveDetail As Boolean = True
			Dim errorDetail As Boolean = False

			With _cfg.Fields
				If .StocktakeStockLocationSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Return

				If saveMain Then
					' saveDetail is True on entry, so the grid save always runs and its result
					' replaces the flag.
					If saveDetail Then saveDetail = _cfg.DataBinder.StocktakeStockLocationGrid_Save()
					' A partial success means some rows were written, so totals must be
					' recalculated through PostSave even though the save as a whole did not fully
					' succeed.
					If .StocktakeStockLocationGrid.IsPartialSuccess Then errorDetail = True


					' The message is stored on the grid and shown only after the refresh below, so
					' it must be set or cleared first. Clearing it to Nothing stops a message from
					' an earlier failed save from lingering. With ErrorCount 3 the text begins "3
					' record(s) could not be saved".
					If .StocktakeStockLocationGrid.HasError Then
						.StocktakeStockLocationGrid.SaveErrorMessage = $"{.StocktakeStockLocationGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.StocktakeStockLocationGrid.SaveErrorMessage = Nothing
					End If
				End If


				' PostSave refreshes the screen itself, in addition to any refresh that follows.
				If errorDetail Then _cfg.BusinessLogic.PostSave()

				' On failure only this grid is reloaded, so the main record and the other grids
				' are left as they are. The error box is shown after that reload.
				If saveMain And saveDetail Then
					_cfg.Refresh()
				Else
					If saveMain Then
						_cfg.DataBinder.Refresh_StocktakeStockLocationGrid()
						If .StocktakeStockLocationGrid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.StocktakeStockLocationGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Same flow as the stock-location save, applied to the stock-cage grid with its own save,
		''' refresh and error message.
		''' </summary>
		Public Sub StocktakeStockLocation_StockCageSaveButton_Click(sender As Object, e As EventArgs)

			Dim saveMain As Boolean = True
			Dim saveDetail As Boolean = True
			Dim errorDetail As Boolean = False

			With _cfg.Fields
				If .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Return

				If saveMain Then
					If saveDetail Then saveDetail = _cfg.DataBinder.StocktakeStockLocation_StockCageGrid_Save()
					If .StocktakeStockLocation_StockCageGrid.IsPartialSuccess Then errorDetail = True


					If .StocktakeStockLocation_StockCageGrid.HasError Then
						.StocktakeStockLocation_StockCageGrid.SaveErrorMessage = $"{.StocktakeStockLocation_StockCageGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.StocktakeStockLocation_StockCageGrid.SaveErrorMessage = Nothing
					End If
				End If


				If errorDetail Then _cfg.BusinessLogic.PostSave()

				If saveMain And saveDetail Then
					_cfg.Refresh()
				Else
					If saveMain Then
						_cfg.DataBinder.Refresh_StocktakeStockLocation_StockCageGrid()
						If .StocktakeStockLocation_StockCageGrid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.StocktakeStockLocation_StockCageGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Same flow as the stock-location save, applied to the dispatch-pallet grid with its own
		''' save, refresh and error message.
		''' </summary>
		Public Sub StocktakeStockLocation_DispatchPalletSaveButton_Click(sender As Object, e As EventArgs)

			Dim saveMain As Boolean = True
			Dim saveDetail As Boolean = True
			Dim errorDetail As Boolean = False

			With _cfg.Fields
				If .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Return

				If saveMain Then
					If saveDetail Then saveDetail = _cfg.DataBinder.StocktakeStockLocation_DispatchPalletGrid_Save()
					If .StocktakeStockLocation_DispatchPalletGrid.IsPartialSuccess Then errorDetail = True


					If .StocktakeStockLocation_DispatchPalletGrid.HasError Then
						.StocktakeStockLocation_DispatchPalletGrid.SaveErrorMessage = $"{.StocktakeStockLocation_DispatchPalletGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.StocktakeStockLocation_DispatchPalletGrid.SaveErrorMessage = Nothing
					End If
				End If


				If errorDetail Then _cfg.BusinessLogic.PostSave()

				If saveMain And saveDetail Then
					_cfg.Refresh()
				Else
					If saveMain Then
						_cfg.DataBinder.Refresh_StocktakeStockLocation_DispatchPalletGrid()
						If .StocktakeStockLocation_DispatchPalletGrid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.StocktakeStockLocation_DispatchPalletGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' With no StocktakeID the record has never been saved, so the screen is closed after
		''' clearing the dirty flag and applying cancel permissions. For an existing record, each
		''' grid's counts are reset and the screen is reloaded instead of closed.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)


			With _cfg.Fields

				If Not .StocktakeID.HasValue Then


					_cfg.DataBinder.IsDirty = False
					Main_RefreshControlPermissions(UserInteractionType.Cancel, Nothing)
					MainForm.CloseScreen(_cfg)
				Else
					''if there is something in the grid, cancel just resets the new rows flag etc
					.StocktakeStockLocationGrid.ResetCounts()
					.StocktakeStockLocation_StockCageGrid.ResetCounts()
					.StocktakeStockLocation_DispatchPalletGrid.ResetCounts()
					_cfg.Refresh()
				End If

			End With 'fields
		End Sub

		''' <summary>
		''' When focus leaves the grid on a new row that fails
		''' StocktakeStockLocationGrid_RowIsValid, that row is deleted so a half-entered row is not
		''' kept. The null check comes first and AndAlso short-circuits, so IsNewRow is never read
		''' on Nothing.
		''' </summary>
		Friend Sub StocktakeStockLocationGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .StocktakeStockLocationGrid.CurrentRow(False) IsNot Nothing AndAlso .StocktakeStockLocationGrid.CurrentRow(False).IsNewRow AndAlso StocktakeStockLocationGrid_RowIsValid(.StocktakeStockLocationGrid.CurrentRow(False)) = False Then

					.StocktakeStockLocationGrid.DeleteCurrentRow()
				End If
			End With 'Fields
		End Sub 'StocktakeStockLocationGrid_Leave

		''' <summary>
		''' Same rule as the stock-location grid: an invalid new current row is deleted when focus
		''' leaves the stock-cage grid.
		''' </summary>
		Friend Sub StocktakeStockLocation_StockCageGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .StocktakeStockLocation_StockCageGrid.CurrentRow(False) IsNot Nothing AndAlso .StocktakeStockLocation_StockCageGrid.CurrentRow(False).IsNewRow AndAlso StocktakeStockLocation_StockCageGrid_RowIsValid(.StocktakeStockLocation_StockCageGrid.CurrentRow(False)) = False Then

					.StocktakeStockLocation_StockCageGrid.DeleteCurrentRow()
				End If
			End With 'Fields
		End Sub 'StocktakeStockLocation_StockCageGrid_Leave

		''' <summary>
		''' Same rule as the stock-location grid: an invalid new current row is deleted when focus
		''' leaves the dispatch-pallet grid.
		''' </summary>
		Friend Sub StocktakeStockLocation_DispatchPalletGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False) IsNot Nothing AndAlso .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).IsNewRow AndAlso StocktakeStockLocation_DispatchPalletGrid_RowIsValid(.StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False)) = False Then

					.StocktakeStockLocation_DispatchPalletGrid.DeleteCurrentRow()
				End If
			End With 'Fields
		End Sub 'StocktakeStockLocation_DispatchPalletGrid_Leave

#End Region 'Events


#Region "UI"


#End Region 'UI


#Region "Properties"

#End Region 'Properties


#Region "Methods"

		''' <summary>
		''' Colours the status text box from TrafficLightID. The foreground is reset and the
		''' background set to a fixed default first, so a record without a traffic light does not
		''' keep the colours of the previously shown record.
		''' </summary>
		Friend Sub ApplyTrafficLight()


			With _cfg.Fields
				.StocktakeStatusNameTextBox.ForeColor = Nothing

				.StocktakeStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

				If .TrafficLightID IsNot Nothing Then
					.StocktakeStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)

					.StocktakeStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
				End If
				' Permissions are applied after the colours are set, so this call comes last.
				.StocktakeStatusNameTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
		''' <summary>
		''' For a saved stocktake, each tab caption gets a count read from the cached screen data; a
		''' cached count of 5 gives "Stock Cages (5)". A new stocktake with no StocktakeID gets
		''' plain captions with no counts.
		''' </summary>
		Friend Sub ApplyTabCount()

			With _cfg.Fields
				If .StocktakeID IsNot Nothing Then
					.Tabs.SetCaption("StocktakeAssetAudit", "Audit Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.STOCKTAKEASSETAUDITCOUNT, True) & ")")
					.Tabs.SetCaption("StocktakeStockLocation", "Warehouse Stock Locations (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.STOCKTAKESTOCKLOCATIONCOUNT, True) & ")")
					.Tabs.SetCaption("StocktakeStockLocation_StockCage", "Stock Cages (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.STOCKTAKESTOCKLOCATIONCOUNT, True) & ")")
					.Tabs.SetCaption("StocktakeStockLocation_DispatchPallet", "Dispatch Pallets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.STOCKTAKESTOCKLOCATIONCOUNT, True) & ")")
					.Tabs.SetCaption("StocktakeItem", "Stocktake Items (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.TOTALSTOCKTAKEITEMCOUNT, True) & ")")
					.Tabs.SetCaption("StocktakeAsset", "Stocktake Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.TOTALSTOCKTAKEASSETCOUNT, True) & ")")
					.Tabs.SetCaption("Movement", "Asset Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.MOVEMENTCOUNT, True) & ")")
					.Tabs.SetCaption("StockLocationMovement", "Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.StockTake.Fields.STOCKLOCATIONMOVEMENTCOUNT, True) & ")")
				Else
					.Tabs.SetCaption("StocktakeAssetAudit", "Audit Assets")
					.Tabs.SetCaption("StocktakeStockLocation", "Warehouse Stock Locations")
					.Tabs.SetCaption("StocktakeStockLocation_StockCage", "Stock Cages")
					.Tabs.SetCaption("StocktakeStockLocation_DispatchPallet", "Dispatch Pallets")
					.Tabs.SetCaption("StocktakeItem", "Stocktake Items")
					.Tabs.SetCaption("StocktakeAsset", "Stocktake Assets")
					.Tabs.SetCaption("Movement", "Asset Movements")
					.Tabs.SetCaption("StockLocationMovement", "Movements")
				End If
			End With
		End Sub

		''' <summary>
		''' Recalculates totals for the current StocktakeID and then always refreshes the screen,
		''' whether or not the calculation succeeded. It returns False on failure, but the save
		''' handlers ignore the return value.
		''' </summary>
		Friend Function PostSave() As Boolean

			With _cfg.Fields
				Dim isSuccess = True
				Dim pr As GALROREN.Common.DAL.Framework.ProcResult

				pr = DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID, False, Nothing)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					' Validation failures are only shown to the user; any other failure is also
					' logged before being shown.
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If


				_cfg.Refresh()

				Return isSuccess
			End With 'Fields
		End Function

		''''~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~''
		''''~~Action buttons Stocktake business logic functions//TBA~~''
		''''~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~''

		Friend Function Stocktake_Cancel() As Boolean
			With _cfg.Fields
				Dim isSuccess = True
				Dim pr As GALROREN.Common.DAL.Framework.ProcResult

				' Passing False cancels the stocktake, while Stocktake_UndoCancel passes True to
				' the same procedure. Totals are recalculated even if the cancel fails, and the
				' result is False if either step failed.
				pr = DataLayer.Stocktake_Cancel.Execute(.StocktakeID, False)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If

				pr = DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID, False, Nothing)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If
				_cfg.Refresh()

				Return isSuccess
			End With 'Fields
		End Function

		''' <summary>
		''' Asks for confirmation first, and answering No returns False with nothing written. The
		''' prompt text is a non-empty literal, so the prompt always shows; an empty text would skip
		''' it.
		''' </summary>
		Friend Function Stocktake_Complete() As Boolean
			With _cfg.Fields
				''  Custom prompt text
				Dim text As String = "Are you sure you want to complete this Stocktake?"
				If Not String.IsNullOrEmpty(text) AndAlso RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(text, False) = DialogResult.No Then Return False

				Dim isSuccess = True
				Dim pr As GALROREN.Common.DAL.Framework.ProcResult

				pr = DataLayer.Stocktake_Complete.Execute(.StocktakeID)
				' A failed completion refreshes and returns at once, skipping the totals
				' calculation. The cancel and undo actions, by contrast, go on to recalculate
				' totals after a failure.
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
					_cfg.Refresh()

					Return False
				End If
				' A failure here still makes the function return False, even though the completion
				' itself has already succeeded.
				pr = DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID, False, Nothing)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If
				_cfg.Refresh()

				Return isSuccess
			End With 'Fields
		End Function

		''' <summary>
		''' Reverses a cancellation by calling the cancel procedure with True. It then recalculates
		''' totals and refreshes exactly as Stocktake_Cancel does.
		''' </summary>
		Friend Function Stocktake_UndoCancel() As Boolean
			With _cfg.Fields
				Dim isSuccess = True
				Dim pr As GALROREN.Common.DAL.Framework.ProcResult

				pr = DataLayer.Stocktake_Cancel.Execute(.StocktakeID, True)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If
				pr = DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID, False, Nothing)
				If Not pr.Success Then
					''  Flag error as OK has been pressed bypassing initial validation
					isSuccess = False
					If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
				End If
				_cfg.Refresh()

				Return isSuccess
			End With 'Fields
		End Function

#End Region 'Methods


	End Class 'BusinessLogic

End Namespace 'GALROREN.Main.Screens.Stocktake.Details
