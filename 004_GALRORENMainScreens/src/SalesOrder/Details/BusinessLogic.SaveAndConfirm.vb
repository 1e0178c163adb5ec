' Handles the save, cancel and workflow-action buttons of the consignment order details screen,
' working through the shared _cfg object. Each save handler checks that the button's permission is
' Update and calls the matching DataBinder save. Grid saves also build an error message from the
' grid's error count. After a save, the handler either reloads the whole screen with _cfg.Refresh
' or reloads only the failing grid and shows the message. Workflow actions ask for confirmation,
' run DataLayer procedures whose failures are logged (when not validation errors) and shown, then
' recalculate totals and refresh.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports K = RalnoRo.WinForms.Constants
Imports BDL = GALROREN.Common.DAL.Silos


Namespace SalesOrder.Details
	Partial Public Class BusinessLogic

		''' <summary>
		''' Saves the order header. Main_Save runs only when the permission is Update and
		''' Main_PreSave returns True. After a successful save, totals are recalculated before
		''' _cfg.Refresh reloads the screen, so the refreshed view shows the new totals. If PreSave
		''' or Save fails, nothing is refreshed and the user's edits stay on screen.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True
			Dim IsDirty = False

			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
				If _cfg.DataBinder.Main_PreSave Then

					Dim IsSaved = _cfg.DataBinder.Main_Save()
					' IsDirty simply follows IsSaved, so totals are recalculated only after a
					' successful save.
					If IsSaved Then IsDirty = True

					If IsDirty Then
						' The Boolean result is ignored: SalesOrder_CalcTotals shows its own
						' message on failure, and the refresh below still runs.
						_cfg.BusinessLogic.SalesOrder_CalcTotals()
					End If
					' canClose starts True and is never changed, so the refresh depends only on
					' IsSaved.
					If IsSaved And canClose Then _cfg.Refresh()
				End If
			End If
		End Sub

		''' <summary>
		''' Saves edited order-line rows. IsSaved starts True and is replaced by the grid save
		''' result. The grid's error message is rebuilt or cleared from HasError. A full save leads
		''' to a whole-screen refresh; otherwise only this grid is reloaded and its stored message
		''' is shown.
		''' </summary>
		Public Sub SalesOrderLineSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True
			Dim IsSaved As Boolean = True

			With _cfg.Fields
				If .SalesOrderLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
					If canClose Then
						If IsSaved Then
							IsSaved = _cfg.DataBinder.SalesOrderLineGrid_Save()
						End If

						If .SalesOrderLineGrid.IsPartialSuccess Then
							'nothing to do, allow close
						End If
						If .SalesOrderLineGrid.HasError Then
							' Example: with ErrorCount 3 the message begins "3 record(s) could not
							' be saved." It is stored on the grid so the later branch can show it.
							.SalesOrderLineGrid.SaveErrorMessage = $"{.SalesOrderLineGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else
							' Clearing the message on success stops text from an earlier failed
							' save being shown after a later save.
							.SalesOrderLineGrid.SaveErrorMessage = Nothing
						End If
					End If
					' On failure only the grid is reloaded rather than the whole screen, and the
					' message box appears only while the grid still reports errors.
					If IsSaved And canClose Then
						_cfg.Refresh()
					ElseIf canClose Then
						_cfg.DataBinder.Refresh_SalesOrderLineGrid()
						If .SalesOrderLineGrid.HasError Then
							MessageBoxHelper.ShowOK(.SalesOrderLineGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Same save pattern as SalesOrderLineSaveButton_Click, applied to the transfer-line grid
		''' and its own save and refresh methods.
		''' </summary>
		Public Sub SalesOrderTransferLineSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True
			Dim IsSaved As Boolean = True

			With _cfg.Fields
				If .SalesOrderTransferLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
					If canClose Then
						If IsSaved Then
							IsSaved = _cfg.DataBinder.SalesOrderTransferLineGrid_Save()
						End If

						If .SalesOrderTransferLineGrid.IsPartialSuccess Then
							'nothing to do, allow close
						End If
						If .SalesOrderTransferLineGrid.HasError Then
							.SalesOrderTransferLineGrid.SaveErrorMessage = $"{.SalesOrderTransferLineGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else
							.SalesOrderTransferLineGrid.SaveErrorMessage = Nothing
						End If
					End If
					If IsSaved And canClose Then
						_cfg.Refresh()
					ElseIf canClose Then
						_cfg.DataBinder.Refresh_SalesOrderTransferLineGrid()
						If .SalesOrderTransferLineGrid.HasError Then
							MessageBoxHelper.ShowOK(.SalesOrderTransferLineGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Same save pattern as SalesOrderLineSaveButton_Click, applied to the asset-type grid and
		''' its own save and refresh methods.
		''' </summary>
		Public Sub SalesOrderAssetTypeSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True
			Dim IsSaved As Boolean = True

			With _cfg.Fields
				If .SalesOrderAssetTypeSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
					If canClose Then
						If IsSaved Then
							IsSaved = _cfg.DataBinder.SalesOrderAssetTypeGrid_Save()
						End If

						If .SalesOrderAssetTypeGrid.IsPartialSuccess Then
							'nothing to do, allow close
						End If
						If .SalesOrderAssetTypeGrid.HasError Then
							.SalesOrderAssetTypeGrid.SaveErrorMessage = $"{.SalesOrderAssetTypeGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else
							.SalesOrderAssetTypeGrid.SaveErrorMessage = Nothing
						End If
					End If
					If IsSaved And canClose Then
						_cfg.Refresh()
					ElseIf canClose Then
						_cfg.DataBinder.Refresh_SalesOrderAssetTypeGrid()
						If .SalesOrderAssetTypeGrid.HasError Then
							MessageBoxHelper.ShowOK(.SalesOrderAssetTypeGrid.SaveErrorMessage, False)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Saves invoice settings in the same way as the header save: PreSave gate, then Save, then
		''' refresh on success. No totals are recalculated afterwards.
		''' </summary>
		Public Sub InvoiceSettingsSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True

			If _cfg.Fields.InvoiceSettingsSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
				If _cfg.DataBinder.InvoiceSettings_PreSave Then
					Dim IsSaved = _cfg.DataBinder.InvoiceSettings_Save()
					If IsSaved And canClose Then
						_cfg.Refresh()
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Saves the file grid with the usual grid pattern, then hands the outcome to SaveFile. The
		''' unbound entries in the file list box are cleared at the end, whether the save succeeded
		''' or not.
		''' </summary>
		Public Sub SalesOrderFileSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True
			Dim IsSaved As Boolean = True

			With _cfg.Fields
				If .SalesOrderFileSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
					' UpdateErrorList is emptied before the grid save runs.
					.UpdateErrorList.Clear()

					If canClose Then
						If IsSaved Then
							IsSaved = _cfg.DataBinder.SalesOrderFileGrid_Save()
						End If

						If .SalesOrderFileGrid.IsPartialSuccess Then
							'nothing to do, allow close
						End If
						If .SalesOrderFileGrid.HasError Then
							.SalesOrderFileGrid.SaveErrorMessage = $"{.SalesOrderFileGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else
							.SalesOrderFileGrid.SaveErrorMessage = Nothing
						End If
					End If

					' SaveFile receives the grid save result while canClose is True, and False
					' otherwise. Example: a failed grid save passes False.
					_cfg.DataBinder.SaveFile(If(canClose, IsSaved, False))

					If IsSaved And canClose Then
						_cfg.Refresh()
					ElseIf canClose Then
						_cfg.DataBinder.Refresh_SalesOrderFileGrid()
						If .SalesOrderFileGrid.HasError Then
							MessageBoxHelper.ShowOK(.SalesOrderFileGrid.SaveErrorMessage, False)
						End If
					End If

					' Runs after both the refresh and the error branch, so unbound file entries
					' never survive a save attempt.
					ClearUnboundList()
				End If
			End With
		End Sub

		''' <summary>
		''' For an order with no SalesOrderID, the handler clears the dirty flag, applies Cancel
		''' permissions and closes the screen. For an existing order, it resets the counts on all
		''' four grids and reloads through _cfg.Refresh, which replaces the edited values with
		''' stored data.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				If Not .SalesOrderID.HasValue Then
					' The dirty flag is cleared before CloseScreen runs.
					_cfg.DataBinder.IsDirty = False
					Main_RefreshControlPermissions(UserInteractionType.Cancel, Nothing)
					MainForm.CloseScreen(_cfg)
				Else
					' Counts are reset before Refresh, so the reloaded grids do not carry counts
					' from an earlier save attempt.
					.SalesOrderLineGrid.ResetCounts()
					.SalesOrderTransferLineGrid.ResetCounts()
					.SalesOrderAssetTypeGrid.ResetCounts()

					.SalesOrderFileGrid.ResetCounts()

					_cfg.Refresh()
				End If
			End With

			' Runs in both branches, after the screen has closed or been refreshed.
			ClearUnboundList()
		End Sub

		''' <summary>
		''' When focus leaves the grid while the current row is the new-row placeholder and it fails
		''' SalesOrderLineGrid_RowIsValid, that row is deleted so a half-filled row is not left
		''' behind. AndAlso ensures IsNewRow and validation run only on a non-Nothing row.
		''' </summary>
		Friend Sub SalesOrderLineGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields
				If .SalesOrderLineGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrderLineGrid.CurrentRow(False).IsNewRow AndAlso Not SalesOrderLineGrid_RowIsValid(.SalesOrderLineGrid.CurrentRow(False)) Then
					.SalesOrderLineGrid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Same rule as SalesOrderLineGrid_Leave, using the transfer-line grid and its validator.
		''' </summary>
		Friend Sub SalesOrderTransferLineGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields
				If .SalesOrderTransferLineGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrderTransferLineGrid.CurrentRow(False).IsNewRow AndAlso Not SalesOrderTransferLineGrid_RowIsValid(.SalesOrderTransferLineGrid.CurrentRow(False)) Then
					.SalesOrderTransferLineGrid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Same rule as SalesOrderLineGrid_Leave, using the asset-type grid and its validator.
		''' </summary>
		Friend Sub SalesOrderAssetTypeGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields
				If .SalesOrderAssetTypeGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrderAssetTypeGrid.CurrentRow(False).IsNewRow AndAlso Not SalesOrderAssetTypeGrid_RowIsValid(.SalesOrderAssetTypeGrid.CurrentRow(False)) Then
					.SalesOrderAssetTypeGrid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Same rule as SalesOrderLineGrid_Leave, using the file grid and its validator.
		''' </summary>
		Friend Sub SalesOrderFileGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields
				If .SalesOrderFileGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrderFileGrid.CurrentRow(False).IsNewRow AndAlso Not SalesOrderFileGrid_RowIsValid(.SalesOrderFileGrid.CurrentRow(False)) Then
					.SalesOrderFileGrid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Colours the status textbox. It first resets the foreground and sets the background from
		''' TrafficLightBGColour(12) as the default. When TrafficLightID has a value, both colours
		''' are taken from that ID instead.
		''' </summary>
		Friend Sub ApplyTrafficLight()

			With _cfg.Fields
				.SalesOrderStatusNameTextBox.ForeColor = Nothing
				.SalesOrderStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
				' With no TrafficLightID, the defaults set just above remain in place.
				If .TrafficLightID.HasValue Then
					.SalesOrderStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
					.SalesOrderStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
				End If
				' The permission type is reapplied last, after both colours have been set.
				.SalesOrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Sets tab captions. For a saved order each caption shows a count read from the cached
		''' screen data, for example "Files (4)". For an order without an ID the captions have no
		''' count.
		''' </summary>
		Friend Sub ApplyTabCount()
			With _cfg.Fields
				If .SalesOrderID IsNot Nothing Then
					' GetSingleValue returns Integer?, and concatenating Nothing with & yields an
					' empty string. So a missing count shows as "Consignment Order Lines ()".
					.Tabs.SetCaption("SalesOrderLine", "Consignment Order Lines (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BDL.SalesOrder.Fields.SALESORDERLINECOUNT, True) & ")")
					.Tabs.SetCaption("SalesOrderTransferLine", "Transfer Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BDL.SalesOrder.Fields.SALESORDERTRANSFERLINECOUNT, True) & ")")
					.Tabs.SetCaption("StockLocation_DeliveryPallet", "Delivery Pallets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BDL.SalesOrder.Fields.DELIVERYPALLETCOUNT, True) & ")")
					.Tabs.SetCaption("SalesOrderAssetType", "Foreign Asset Settings (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BDL.SalesOrder.Fields.SALESORDERASSETTYPECOUNT, True) & ")")
					.Tabs.SetCaption("SalesOrderFile", "Files (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BDL.SalesOrder.Fields.SALESORDERFILECOUNT, True) & ")")
				Else
					.Tabs.SetCaption("SalesOrderLine", $"Consignment Order Lines")
					.Tabs.SetCaption("SalesOrderTransferLine", $"Transfer Assets")
					.Tabs.SetCaption("StockLocation_DeliveryPallet", $"Delivery Pallets")
					.Tabs.SetCaption("SalesOrderAssetType", $"Foreign Asset Settings")
					.Tabs.SetCaption("SalesOrderFile", $"Files")
				End If
			End With
		End Sub

		''' <summary>
		''' Sets WFSV.IsSuppressEvents around ClearUnbound so that emptying the list does not run
		''' the screen's event handlers; the flag is reset to False afterwards.
		''' </summary>
		Private Sub ClearUnboundList()
			WFSV.IsSuppressEvents = True
			_cfg.Fields.FileListBox.ClearUnbound()
			WFSV.IsSuppressEvents = False
		End Sub

		''' <summary>
		''' Removes the handlers of any existing helper before creating a new one. Calling this
		''' again therefore leaves a single ListBoxDragDropHelper attached to FileListBox.
		''' </summary>
		Public Sub InitialiseDragDrop()
			With _cfg.Fields
				If .DragDropHelper IsNot Nothing Then
					.DragDropHelper.RemoveHandlers()
					.DragDropHelper = Nothing
				End If

				.DragDropHelper = New ListBoxDragDropHelper(.FileListBox)

				.FileListBox.AllowDrop = True
				' MultiExtended lets the user select several files with Shift and Ctrl.
				.FileListBox.SelectionMode = SelectionMode.MultiExtended
				' Starts the list with no unbound entries.
				.FileListBox.ClearUnbound()
			End With
		End Sub

		''' <summary>
		''' Runs the totals procedure for the current order. It returns False, with a message, when
		''' there is no SalesOrderID or the procedure fails. It does not refresh the screen; callers
		''' do that.
		''' </summary>
		Friend Function SalesOrder_CalcTotals() As Boolean
			With _cfg.Fields
				'do checks
				If .SalesOrderID Is Nothing Then
					MessageBoxHelper.ShowOK("SalesOrderID Is Nothing", False)
					Return False
				End If

				'set local variables
				Dim IsValid As Boolean = True

				'execute API
				Dim result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)

				'process results
				If Not result.Success Then
					IsValid = False
					' Only non-validation failures are logged, with the method name. Every
					' failure, including validation ones, is shown to the user through
					' UserErrorMessage.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_CalcTotals")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				'return
				Return IsValid
			End With
		End Function

		''' <summary>
		''' Asks for confirmation, then cancels the order. Totals are recalculated even if the
		''' cancel failed, and each failure shows its own message. The screen is always refreshed
		''' once the user has agreed. IsValid is False if either step failed.
		''' </summary>
		Friend Function SalesOrder_Cancel() As Boolean
			With _cfg.Fields
				'set local variables
				Dim IsValid As Boolean = True

				'action start
				Dim msg As String = "Are you sure you want to cancel this Consignment Order?"
				If Not String.IsNullOrEmpty(msg) Then
					' Answering No returns False before any procedure runs or any refresh happens.
					If MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then Return False
				End If

				'execute API
				Dim result As Common.DAL.Framework.ProcResult
				result = APSV.DataLayer.SalesOrder_Cancel.Execute(.SalesOrderID)

				'process results
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Cancel")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If
				' The same result variable is reused, so IsValid, not result, records whether the
				' earlier cancel step failed.
				result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Cancel")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				'post success actions (optional)
				_cfg.Refresh()

				'return
				Return IsValid
			End With
		End Function

		''' <summary>
		''' Completes check-in after confirmation, then recalculates totals and refreshes. Both
		''' procedures run regardless of each other's outcome, and IsValid is False if either fails.
		''' </summary>
		Friend Function SalesOrder_CheckIn() As Boolean
			With _cfg.Fields
				'set local variables
				Dim IsValid As Boolean = True

				'action start
				'Check if there are any unchecked in assets and any unexpected assets that have been checked in.
				Dim msg As String = String.Format("Are you sure you want to complete Check In of this Consignment Order?{0}{1}", If(.SalesOrderLineNotCheckedInCount > 0, $"{vbCrLf}* {.SalesOrderLineNotCheckedInCount} Asset(s) have not been checked in and will be marked as 'Missing'", ""), If(.SalesOrderLineForeignAssetCount > 0, $"{vbCrLf}* {.SalesOrderLineForeignAssetCount} unexpected Asset(s) have been Checked In", ""))
				If Not String.IsNullOrEmpty(msg) Then
					If MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then Return False
				End If

				'execute API
				Dim result As Common.DAL.Framework.ProcResult
				' The second argument False runs check-in. SalesOrder_CheckIn_Undo calls the same
				' procedure with True.
				result = APSV.DataLayer.SalesOrder_CheckIn.Execute(.SalesOrderID, False)

				'process results
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_CheckIn")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_CheckIn")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				'post success actions (optional)
				_cfg.Refresh()

				'return
				Return IsValid
			End With
		End Function

		''' <summary>
		''' Reverses check-in by calling the check-in procedure with True, then recalculates totals
		''' and refreshes, using the same failure handling as SalesOrder_CheckIn.
		''' </summary>
		Friend Function SalesOrder_CheckIn_Undo() As Boolean
			With _cfg.Fields
				'set local variables
				Dim IsValid As Boolean = True

				'action start
				Dim msg As String = "Are you sure you want to undo this Consignment Order Check-In?"
				If Not String.IsNullOrEmpty(msg) Then
					If MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then Return False
				End If

				'execute API
				Dim result As Common.DAL.Framework.ProcResult
				' True selects the undo path of the shared check-in procedure.
				result = APSV.DataLayer.SalesOrder_CheckIn.Execute(.SalesOrderID, True)

				'process results
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_CheckIn_Undo")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_CheckIn_Undo")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				'post success actions (optional)
				_cfg.Refresh()

				'return
				Return IsValid
			End With
		End Function

		''' <summary>
		''' Confirms the order, then runs follow-up procedures in order. First order totals are
		''' recalculated and the suggested service contract is calculated for the consignment
		''' client. For THN incoming orders, a delivery is recorded and totals are recalculated
		''' again. For orders that are not incoming, line totals are recalculated. No step stops the
		''' later ones, so one confirm can show several error messages.
		''' </summary>
		Friend Function SalesOrder_Confirm() As Boolean
			With _cfg.Fields
				'do checks
				If .SalesOrderID Is Nothing Then
					MessageBoxHelper.ShowOK("SalesOrderID Is Nothing", False)
					Return False
				End If

				'set local variables
				Dim IsValid As Boolean = True

				'action start
				Dim msg As String = "Are you sure you want to confirm this Consignment Order?"
				If Not String.IsNullOrEmpty(msg) Then
					If MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then Return False
				End If

				'execute API
				Dim result As Common.DAL.Framework.ProcResult
				result = APSV.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID, False)
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				' Runs even if the confirm above failed, because no earlier step returns early.
				result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
				'process results
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				' Keyed on ConsignmentClientID rather than the order ID, so this calculation
				' covers that client.
				result = APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(.ConsignmentClientID, Nothing)
				'process results
				If Not result.Success Then
					IsValid = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				If .IsTHNAndIsIncoming Then
					' Delivery is recorded only for THN incoming orders, after the first totals
					' recalculation.
					result = APSV.DataLayer.SalesOrder_Delivery.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False)
					'process results
					If Not result.Success Then
						IsValid = False
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
						MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
					End If
				End If

				If .IsTHNAndIsIncoming Then
					' Totals are recalculated a second time after the delivery step, so the stored
					' totals include the delivery.
					result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
					'process results
					If Not result.Success Then
						IsValid = False
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
						MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
					End If
				End If

				' IsNotIncoming is tested separately from IsTHNAndIsIncoming, so an order can take
				' the delivery branch, this branch, or neither.
				If .IsNotIncoming Then
					'Run this to ensure the proper quantities set for SalesOrderLines.
					result = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, False, .SalesOrderID, Nothing)
					'process results
					If Not result.Success Then
						IsValid = False
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_Confirm")
						MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
					End If
				End If

				'post success actions (optional)
				_cfg.Refresh()

				'return
				Return IsValid
			End With
		End Function

	End Class
End Namespace
