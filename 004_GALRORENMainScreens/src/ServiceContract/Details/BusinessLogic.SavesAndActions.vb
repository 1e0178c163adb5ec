' Handles the save, cancel, delete and display actions of the service contract detail screen. Each
' save handler first requires FullControl permission on its button. It then saves through
' _cfg.DataBinder and builds a per-grid error message from the grid's error count. On success it
' reloads the whole screen with _cfg.Refresh; otherwise it reloads only that grid and shows the
' message. Some saves run APSV.DataLayer procedures (PostSave, ServiceItem_SortOrder) between the
' save and the reload, so the reloaded data includes their effects.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Services
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings

Namespace ServiceContract.Details
	Partial Public Class BusinessLogic

#Region "Save Buttons"

		''' <summary>
		''' Main record save. The data binder's pre-save check runs first, then the custom pre-save
		''' hook, which can stop the save. If the hook fails or throws, the method returns before
		''' anything is written: a thrown exception is logged and no hook message is shown.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim refreshSave As Boolean = False

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
					' A False pre-save result ends the click with nothing saved and no message
					' raised here.
					If Me._cfg.DataBinder.Main_PreSave Then
						Try
							' A failed hook result stops the save, and its UserMessage is shown
							' only when HasMessage is set.
							_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
							If Not _cfg.CustomMethodResult.Success Then
								If _cfg.CustomMethodResult.HasMessage Then
									MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
								End If
								Return
							End If
						Catch ex As Exception
							MainForm.LogCustomMethodException(ex)
							Return
						End Try

						Dim result As Boolean = Me._cfg.DataBinder.Main_Save

						If result Then
							refreshSave = True
						End If

						' PostSave runs only after a successful main save and before Refresh, so
						' the reload shows its recalculation. Its return value is ignored, so a
						' failed recalculation still lets the screen refresh after its own
						' message.
						If refreshSave Then
							Me._cfg.BusinessLogic.PostSave()
						End If

						' Refresh needs both the save result and continueSave to be True. A failed
						' save leaves the edited values on screen so the user can correct them.
						If result And continueSave Then
							Me._cfg.Refresh()
						End If
					End If
				End If
			End With

		End Sub

		''' <summary>
		''' Check-in save uses the same permission and pre-save gates as the main save, but has no
		''' custom hook and no post-save step. A failed save leaves the screen unrefreshed.
		''' </summary>
		Public Sub ServiceContract_CheckInSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True

			With _cfg.Fields
				If .ServiceContract_CheckInSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
					If Me._cfg.DataBinder.ServiceContract_CheckIn_PreSave Then
						'perform save actions
						Dim result As Boolean = Me._cfg.DataBinder.ServiceContract_CheckIn_Save

						If result And continueSave Then Me._cfg.Refresh()
					End If
				End If
			End With

		End Sub

		''' <summary>
		''' Grid save shared in shape by the model, model group, model group item, service step and
		''' file grids. successState takes the grid's save result. The grid's HasError and
		''' ErrorCount then set SaveErrorMessage, which is reset to Nothing when there are no errors
		''' so an earlier message is not shown again.
		''' </summary>
		Public Sub ServiceContractModelSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim successState As Boolean = True

			With _cfg.Fields
				If .ServiceContractModelSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then

					If continueSave Then
						If successState Then successState = Me._cfg.DataBinder.ServiceContractModelGrid_Save
						If .ServiceContractModelGrid.IsPartialSuccess Then
						Else
						End If
						If .ServiceContractModelGrid.HasError Then
							' Example: with ErrorCount 2 the text begins "2 record(s) could not be
							' saved."
							.ServiceContractModelGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ServiceContractModelGrid.ErrorCount)
						Else
							.ServiceContractModelGrid.SaveErrorMessage = Nothing
						End If
					End If

					' On full success the whole screen reloads; otherwise only this grid reloads.
					' The message box appears only when the grid reports errors, so a False save
					' with no errors shows nothing.
					If continueSave And successState Then
						Me._cfg.Refresh()
					ElseIf continueSave Then
						Me._cfg.DataBinder.Refresh_ServiceContractModelGrid()
						If .ServiceContractModelGrid.HasError Then
							MessageBoxHelper.ShowOK(.ServiceContractModelGrid.SaveErrorMessage)
						End If
					End If

				End If
			End With

		End Sub

		''' <summary>
		''' Same save flow as the model grid, applied to ModelGroupGrid and its refresh method.
		''' </summary>
		Public Sub ModelGroupSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim successState As Boolean = True

			With _cfg.Fields
				If .ModelGroupSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then

					If continueSave Then
						If successState Then successState = Me._cfg.DataBinder.ModelGroupGrid_Save
						If .ModelGroupGrid.IsPartialSuccess Then
						Else
						End If
						If .ModelGroupGrid.HasError Then
							.ModelGroupGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ModelGroupGrid.ErrorCount)
						Else
							.ModelGroupGrid.SaveErrorMessage = Nothing
						End If
					End If

					If continueSave And successState Then
						Me._cfg.Refresh()
					ElseIf continueSave Then
						Me._cfg.DataBinder.Refresh_ModelGroupGrid()
						If .ModelGroupGrid.HasError Then
							MessageBoxHelper.ShowOK(.ModelGroupGrid.SaveErrorMessage)
						End If
					End If

				End If
			End With

		End Sub

		''' <summary>
		''' Same save flow as the model grid, applied to ModelGroupItemGrid and its refresh method.
		''' </summary>
		Public Sub ModelGroupItemSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim successState As Boolean = True

			With _cfg.Fields
				If .ModelGroupItemSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then

					If continueSave Then
						If successState Then successState = Me._cfg.DataBinder.ModelGroupItemGrid_Save
						If .ModelGroupItemGrid.IsPartialSuccess Then
						Else
						End If
						If .ModelGroupItemGrid.HasError Then
							.ModelGroupItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ModelGroupItemGrid.ErrorCount)
						Else
							.ModelGroupItemGrid.SaveErrorMessage = Nothing
						End If
					End If

					If continueSave And successState Then
						Me._cfg.Refresh()
					ElseIf continueSave Then
						Me._cfg.DataBinder.Refresh_ModelGroupItemGrid()
						If .ModelGroupItemGrid.HasError Then
							MessageBoxHelper.ShowOK(.ModelGroupItemGrid.SaveErrorMessage)
						End If
					End If

				End If
			End With

		End Sub

		''' <summary>
		''' Service step save. ServiceItem_PreSave asks for confirmation when the contract is
		''' already confirmed. A No answer sets continueSave to False, so nothing is saved,
		''' renumbered, refreshed or shown.
		''' </summary>
		Public Sub ServiceItemSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim successState As Boolean = True
			Dim refreshSave As Boolean = False

			With _cfg.Fields
				If .ServiceItemSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
					If Me._cfg.BusinessLogic.ServiceItem_PreSave Then
					Else
						continueSave = False
					End If

					If continueSave Then
						If successState Then successState = Me._cfg.DataBinder.ServiceItemGrid_Save
						' Any row saved (a step moved or deleted) flags the follow-up step: the steps are
						' numbered again and reach the contract's assets.
						If .ServiceItemGrid.SuccessCount > 0 Then
							refreshSave = True
						Else
						End If
						If .ServiceItemGrid.HasError Then
							.ServiceItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ServiceItemGrid.ErrorCount)
						Else
							.ServiceItemGrid.SaveErrorMessage = Nothing
						End If
					End If

					' Sort order and asset service item refresh run when any row was saved, and
					' before the screen or grid is reloaded below.
					If refreshSave Then
						Me._cfg.BusinessLogic.ServiceItem_SortOrder()
					End If

					' A partly successful save still triggers the renumbering above, because
					' SuccessCount > 0 even when successState is False; in that case only the grid
					' reloads.
					If continueSave And successState Then
						Me._cfg.Refresh()
					ElseIf continueSave Then
						Me._cfg.DataBinder.Refresh_ServiceItemGrid()
						If .ServiceItemGrid.HasError Then
							MessageBoxHelper.ShowOK(.ServiceItemGrid.SaveErrorMessage)
						End If
					End If

				End If
			End With

		End Sub

		''' <summary>
		''' File save. Alongside the grid rows, DataBinder.SaveFile handles the files themselves.
		''' </summary>
		Public Sub ServiceContractFileSaveButton_Click(sender As Object, e As EventArgs)

			Dim continueSave As Boolean = True
			Dim successState As Boolean = True

			With _cfg.Fields
				If .ServiceContractFileSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
					' UpdateErrorList is emptied at the start of each click, before any save work.
					.UpdateErrorList.Clear()

					If continueSave Then
						If successState Then successState = Me._cfg.DataBinder.ServiceContractFileGrid_Save
						If .ServiceContractFileGrid.IsPartialSuccess Then
						Else
						End If
						If .ServiceContractFileGrid.HasError Then
							.ServiceContractFileGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ServiceContractFileGrid.ErrorCount)
						Else
							.ServiceContractFileGrid.SaveErrorMessage = Nothing
						End If
					End If

					' SaveFile is always called, even after a failed grid save. It receives whether
					' the grid save succeeded.
					Me._cfg.DataBinder.SaveFile(continueSave And successState)

					If continueSave And successState Then
						Me._cfg.Refresh()
					ElseIf continueSave Then
						Me._cfg.DataBinder.Refresh_ServiceContractFileGrid()
						If .ServiceContractFileGrid.HasError Then
							MessageBoxHelper.ShowOK(.ServiceContractFileGrid.SaveErrorMessage)
						End If
					End If

					' Runs after the reload whether or not the save succeeded, emptying the file
					' list box's unbound entries.
					ClearUnboundList()

				End If
			End With

		End Sub

#End Region

#Region "Cancel"

		''' <summary>
		''' For a record with no ServiceContractID, the dirty flag is cleared and permissions are
		''' refreshed before the screen closes. For an existing record, each grid's save counts are
		''' reset and the screen is reloaded. Both paths end by clearing the file list's unbound
		''' entries.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not .ServiceContractID.HasValue Then
					_cfg.DataBinder.IsDirty = False
					Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
					MainForm.CloseScreen(_cfg)
				Else
					.ServiceContractModelGrid.ResetCounts()
					.ModelGroupGrid.ResetCounts()
					.ModelGroupItemGrid.ResetCounts()
					.ServiceItemGrid.ResetCounts()
					.ServiceContractFileGrid.ResetCounts()
					_cfg.Refresh()
				End If
				ClearUnboundList()
			End With
		End Sub

#End Region

#Region "Delete"

		Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Delete happens only after a Yes answer. The screen closes only when
				' DataBinder.Delete returns True, so a failed delete leaves it open.
				Dim msgResponse As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
				If msgResponse = DialogResult.Yes Then
					If Me._cfg.DataBinder.Delete Then
						MainForm.CloseScreen(_cfg)
					End If
				End If
			End With
		End Sub

#End Region

#Region "Grid Auto Delete"

		''' <summary>
		''' Leave handlers for each grid: when validation fails and the current row is the grid's
		''' new row, that row is removed. The Nothing check covers a grid with no current row;
		''' invalid existing rows are left in place.
		''' </summary>
		Friend Sub ServiceContractModelGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not ServiceContractModelGrid_IsValid() Then
					If .ServiceContractModelGrid.CurrentRow IsNot Nothing AndAlso .ServiceContractModelGrid.CurrentRow.IsNewRow Then
						.ServiceContractModelGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub

		Friend Sub ModelGroupGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not ModelGroupGrid_IsValid() Then
					If .ModelGroupGrid.CurrentRow IsNot Nothing AndAlso .ModelGroupGrid.CurrentRow.IsNewRow Then
						.ModelGroupGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub

		Friend Sub ModelGroupItemGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not ModelGroupItemGrid_IsValid() Then
					If .ModelGroupItemGrid.CurrentRow IsNot Nothing AndAlso .ModelGroupItemGrid.CurrentRow.IsNewRow Then
						.ModelGroupItemGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub

		Friend Sub ServiceItemGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not ServiceItemGrid_IsValid() Then
					If .ServiceItemGrid.CurrentRow IsNot Nothing AndAlso .ServiceItemGrid.CurrentRow.IsNewRow Then
						.ServiceItemGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub

		Friend Sub ServiceContractFileGrid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not ServiceContractFileGrid_IsValid() Then
					If .ServiceContractFileGrid.CurrentRow IsNot Nothing AndAlso .ServiceContractFileGrid.CurrentRow.IsNewRow Then
						.ServiceContractFileGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub

#End Region

#Region "Traffic Light"

		''' <summary>
		''' Colours are first reset: ForeColor to Nothing and the back colour to
		''' TrafficLightBGColour(12). Both are then replaced when TrafficLightID has a value.
		''' Permission styling is applied after the colours are set.
		''' </summary>
		Friend Sub ApplyTrafficLight()
			With _cfg.Fields
				.ServiceContractStatusNameTextBox.ForeColor = Nothing
				.ServiceContractStatusNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

				If .TrafficLightID.HasValue Then
					.ServiceContractStatusNameTextBox.ForeColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
					.ServiceContractStatusNameTextBox.ReadOnlyBackColor = GALROREN.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
				End If

				.ServiceContractStatusNameTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

#End Region

#Region "Tab Counts"

		''' <summary>
		''' For a saved record, captions include counts read from SCREENDATA's cached values, e.g. a
		''' model count of 3 gives "Valid Models (3)". With no ServiceContractID, plain captions
		''' without counts are used.
		''' </summary>
		Friend Sub ApplyTabCount()
			With _cfg.Fields
				If .ServiceContractID.HasValue Then
					.Tabs.SetCaption("ServiceContractModel", "Valid Models (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTMODELCOUNT, True) & ")")
					.Tabs.SetCaption("ModelGroup", "Model Groups (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTMODELGROUPCOUNT, True) & ")")
					.Tabs.SetCaption("ServiceItem", "Service Steps (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICEITEMCOUNT, True) & ")")
					.Tabs.SetCaption("ServiceContractItem", "Quarantine Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTITEMACTIVECOUNT, True) & ")")
					.Tabs.SetCaption("ServiceContractFile", "Files (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTFILECOUNT, True) & ")")
				Else
					.Tabs.SetCaption("ServiceContractModel", "Valid Models")
					.Tabs.SetCaption("ModelGroup", "Model Groups")
					.Tabs.SetCaption("ServiceItem", "Service Steps")
					.Tabs.SetCaption("ServiceContractItem", "Quarantine Assets")
					.Tabs.SetCaption("ServiceContractFile", "Files")
				End If
			End With
		End Sub

#End Region

		''' <summary>
		''' Events are suppressed only while the unbound entries are cleared, and IsSuppressEvents
		''' is set back to False afterwards rather than to its earlier value.
		''' </summary>
		Private Sub ClearUnboundList()
			WFSV.IsSuppressEvents = True
			_cfg.Fields.FileListBox.ClearUnbound()
			WFSV.IsSuppressEvents = False
		End Sub

		''' <summary>
		''' Any existing helper has its handlers removed before a new one is attached, so repeated
		''' calls don't stack handlers on FileListBox. MultiExtended allows several entries to be
		''' selected with Shift and Ctrl.
		''' </summary>
		Public Sub InitialiseDragDrop()
			With _cfg.Fields
				If .DragDropHelper IsNot Nothing Then
					.DragDropHelper.RemoveHandlers()
					.DragDropHelper = Nothing
				End If
				.DragDropHelper = New ListBoxDragDropHelper(.FileListBox)
				.FileListBox.AllowDrop = True
				.FileListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
				.FileListBox.ClearUnbound()
			End With
		End Sub

		''' <summary>
		''' Runs the suggested service contract recalculation for the current ClientID. On failure
		''' it shows the user error message, logs only non-validation failures, and returns False.
		''' </summary>
		Friend Function PostSave() As Boolean
			With Me._cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim successOK As Boolean = True
				result = APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(
				.ClientID, Nothing)
				If Not result.Success Then
					successOK = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If
				Return successOK
			End With

		End Function

		''' <summary>
		''' Confirm and unconfirm call the same procedure and differ only in its second argument:
		''' False here, True in ServiceContract_Unconfirm. The screen is refreshed whether or not
		''' the call succeeded.
		''' </summary>
		Friend Function ServiceContract_Confirm() As Boolean
			With Me._cfg.Fields
				Dim successOK As Boolean = True
				Dim result = APSV.DataLayer.ServiceContract_Confirm.Execute(.ServiceContractID, False)

				If Not result.Success Then
					successOK = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If
				_cfg.Refresh()
				Return successOK
			End With
		End Function

		''' <summary>
		''' Same as ServiceContract_Confirm, but passes True as the second argument; failures are
		''' reported the same way.
		''' </summary>
		Friend Function ServiceContract_Unconfirm() As Boolean
			With Me._cfg.Fields
				Dim successOK As Boolean = True
				Dim result = APSV.DataLayer.ServiceContract_Confirm.Execute(.ServiceContractID, True)

				If Not result.Success Then
					successOK = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If
				_cfg.Refresh()
				Return successOK
			End With
		End Function

		''' <summary>
		''' A prompt is built only for a confirmed contract. An empty message skips the question and
		''' returns True, and only an explicit No returns False.
		''' </summary>
		Friend Function ServiceItem_PreSave() As Boolean
			With Me._cfg.Fields
				Dim context = ""
				Dim isConfirmed = .IsConfirmed

				If isConfirmed Then
					context = "Are you sure you want to change these processing steps? This Service Contract has already been confirmed."
				End If

				Dim msg As String
				msg = $"{context}"

				If Not String.IsNullOrEmpty(msg) Then
					Dim msgResponse As DialogResult = MessageBoxHelper.ShowYesNo(msg, False)
					If msgResponse = DialogResult.No Then
						Return False
					End If
				End If

			End With

			Return True
		End Function

		''' <summary>
		''' Renumbers the contract's steps, then refreshes its asset service items. The second call
		''' runs even if the first failed, each failure shows its own message, and the result is
		''' False if either failed.
		''' </summary>
		Friend Function ServiceItem_SortOrder() As Boolean
			With Me._cfg.Fields
				Dim successOK As Boolean = True
				Dim result = APSV.DataLayer.ServiceItem_SortOrder.Execute(.ServiceContractID)

				If Not result.Success Then
					successOK = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				' The two Nothing arguments leave the refresh scoped only by ServiceContractID.
				result = APSV.DataLayer.AssetServiceItem_Refresh.Execute(.ServiceContractID, Nothing, Nothing)
				If Not result.Success Then
					successOK = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				Return successOK

			End With

		End Function

	End Class

End Namespace
