' Drives the dispatch order details screen's save, cancel, status-change and file actions through
' the shared _cfg object, using its Fields, DataBinder and Refresh. The two save handlers check
' the button's permission first, save through the data binder, run follow-up data-layer calls such
' as the totals recalculation, and then reload the screen. Each status method calls data-layer
' procedures in turn. On a failure it logs errors that are not validation errors, shows the user
' message, and returns False. File handling clears the unbound file list with events suppressed,
' and downloads stored files into the user's Downloads folder.
Imports RalnoRo.WinForms.Settings


Namespace DispatchOrder.Details

	Partial Public Class BusinessLogic


#Region "Save Logic"
		''' <summary>
		''' Does nothing unless the button is Editable, then passes three gates in order: the
		''' binder's pre-save, the optional custom pre-save, and the save itself. If the custom
		''' pre-save fails or throws, the click ends with nothing saved; an exception is logged but
		''' not shown. After a successful save, PostSave recalculates totals and the screen is
		''' refreshed. PostSave's return value is ignored, so a failed totals recalculation still
		''' leads to a refresh.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			' Fixed at True here, so whether the screen refreshes depends only on saveSuccess.
			Dim refreshParent As Boolean = True
			Dim saveSuccess As Boolean = False
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Editable Then
				Return
			End If

			If Not _cfg.DataBinder.Main_PreSave() Then Return

			' ******** Custom Pre Save (Optional) *******
			Try
				' The result is kept on _cfg rather than in a local, so other code that reads
				' CustomMethodResult sees the latest outcome.
				_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage = True Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					Return
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				Return
			End Try
			' *******************************************

			' Save this screen only
			saveSuccess = _cfg.DataBinder.Main_Save()

			If saveSuccess Then
				saveSuccess = True
			End If

			If saveSuccess Then
				' ******** Custom Post Save (Optional) *******
				_cfg.BusinessLogic.PostSave()
				' *******************************************
			End If

			If saveSuccess And refreshParent Then
				_cfg.Refresh()
			End If
		End Sub
		''' <summary>
		''' Saves only the file grid, not the main record. Errors from an earlier attempt are
		''' cleared before saving. With an ErrorCount of 2, the format string gives "2 record(s)
		''' could not be saved. Please click the red error icon(s)..." because the {2} slot is
		''' empty.
		''' </summary>
		Public Sub DispatchOrderFileSaveButton_Click(sender As Object, e As System.EventArgs)
			Dim refreshParent As Boolean = True
			Dim thisScreenSuccess As Boolean = True
			With _cfg.Fields
				If .DispatchOrderFileSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Editable Then
					Return
				End If
				.UpdateErrorList.Clear()
				If refreshParent Then
					' thisScreenSuccess starts as True, so the grid save runs, and its result
					' decides which refresh path follows.
					If thisScreenSuccess Then thisScreenSuccess = _cfg.DataBinder.DispatchOrderFileGrid_Save()
					If .DispatchOrderFileGrid.IsPartialSuccess Then
					End If
					If .DispatchOrderFileGrid.HasError Then
						.DispatchOrderFileGrid.SaveErrorMessage = String.Format("{0} {1}.{2} Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .DispatchOrderFileGrid.ErrorCount, "record(s) could not be saved", "")
					Else
						.DispatchOrderFileGrid.SaveErrorMessage = Nothing
					End If
				End If
				' refreshParent is True, so SaveFile receives the grid's save result; the Nothing
				' branch is not reached in this method.
				_cfg.DataBinder.SaveFile(If(refreshParent = True, thisScreenSuccess, Nothing))
				' On success the whole screen reloads. On failure only the grid is refreshed, and
				' the error message is shown while errors remain on the grid.
				If refreshParent And thisScreenSuccess Then
					_cfg.Refresh()
				ElseIf refreshParent Then
					_cfg.DataBinder.Refresh_DispatchOrderFileGrid()
					If .DispatchOrderFileGrid.HasError Then
						MessageBoxHelper.ShowOK(.DispatchOrderFileGrid.SaveErrorMessage)
					End If
				End If

				' Reset Unbound List
				ClearUnboundList()
			End With
		End Sub

#End Region

#Region "Cancel Logic"
		''' <summary>
		''' For a new record, which has no DispatchOrderID yet, IsDirty is cleared and permissions
		''' are set for a cancel before the screen closes, so pending edits are dropped. For an
		''' existing record, the grid's counts are reset and the screen reloads its saved values. In
		''' both cases the unbound file list is emptied afterwards.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' Revert values back to last saved values
				' If this is a new record, close the screen instead
				If Not .DispatchOrderID.HasValue Then
					_cfg.DataBinder.IsDirty = False
					Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Cancel)
					MainForm.CloseScreen(_cfg)
				Else
					.DispatchOrderFileGrid.ResetCounts()
					_cfg.Refresh()
				End If
			End With

			' Reset Unbound List
			ClearUnboundList()
		End Sub

		''' <summary>
		''' When focus leaves an invalid grid, only a half-entered new row is deleted; invalid
		''' existing rows stay so they can be corrected. The current row is checked for Nothing
		''' first because the grid may have no current row.
		''' </summary>
		Friend Sub DispatchOrderFileGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				If Not DispatchOrderFileGrid_IsValid() Then
					If .DispatchOrderFileGrid.CurrentRow(False) IsNot Nothing AndAlso .DispatchOrderFileGrid.CurrentRow(False).IsNewRow Then
						.DispatchOrderFileGrid.DeleteCurrentRow()
					End If
				End If
			End With
		End Sub
#End Region


#Region "Traffic Light"
		''' <summary>
		''' Starts from the default foreground and the background for traffic light 12, then uses
		''' the order's own traffic light colours when TrafficLightID has a value.
		''' </summary>
		Friend Sub ApplyTrafficLight()
			With _cfg.Fields
				.DispatchOrderStatusNameTextBox.ForeColor = Nothing
				.DispatchOrderStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

				If .TrafficLightID.HasValue Then
					.DispatchOrderStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
					.DispatchOrderStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
				End If

				.DispatchOrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region "Set Tab Counts"
		''' <summary>
		''' Counts come from the cached screen data and are shown only once the order exists. For
		''' example, a TOTALASSETCOUNT of 3 gives "Assets (3)". A null count concatenates as an
		''' empty string, giving "Assets ()". A new order gets plain captions.
		''' </summary>
		Friend Sub ApplyTabCount()
			With _cfg.Fields
				If .DispatchOrderID.HasValue Then
					.Tabs.SetCaption("SalesOrderLine", "Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.TOTALASSETCOUNT, True) & ")")
					.Tabs.SetCaption("DispatchOrderStockLocation_StockCage", "Stock Cages (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.STOCKLOCATION_STOCKCAGECOUNT, True) & ")")
					.Tabs.SetCaption("StockLocation_DispatchPallet", "Dispatch Pallets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.STOCKLOCATION_DISPATCHPALLETCOUNT, True) & ")")
					.Tabs.SetCaption("DispatchLoadOrder", "Transport Costs (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.DISPATCHLOADORDERCOUNT, True) & ")")
					.Tabs.SetCaption("DispatchOrderFile", "Files (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DispatchOrder.Fields.DISPATCHORDERFILECOUNT, True) & ")")
				Else
					' Reset Tab Counts
					.Tabs.SetCaption("SalesOrderLine", "Assets")
					.Tabs.SetCaption("DispatchOrderStockLocation_StockCage", "Stock Cages")
					.Tabs.SetCaption("StockLocation_DispatchPallet", "Dispatch Pallets")
					.Tabs.SetCaption("DispatchLoadOrder", "Transport Costs")
					.Tabs.SetCaption("DispatchOrderFile", "Files")
				End If
			End With
		End Sub
#End Region

		''' <summary>
		''' Called after every save and cancel, so files dropped onto the list but not saved are
		''' discarded.
		''' </summary>
		Private Sub ClearUnboundList()
			WFSV.IsSuppressEvents = True ' Suppress Save Msg
			_cfg.Fields.FileListBox.ClearUnbound()
			WFSV.IsSuppressEvents = False
		End Sub

		''' <summary>
		''' Any previous helper's handlers are removed before it is replaced, so calling this again
		''' does not leave the list handling drops twice. The list is then set to accept drops and
		''' multiple selection, and is emptied.
		''' </summary>
		Public Sub InitialiseDragDrop()
			With _cfg.Fields
				If .DragDropHelper IsNot Nothing Then
					.DragDropHelper.RemoveHandlers()
					.DragDropHelper = Nothing
				End If
				.DragDropHelper = New RalnoRo.WinForms.Controls.ListBoxes.ListBoxDragDropHelper(.FileListBox)
				.FileListBox.AllowDrop = True
				.FileListBox.SelectionMode = RalnoRo.WinForms.Controls.ListBoxes.SelectionMode.Many
				.FileListBox.ClearUnbound()
			End With
		End Sub

#Region "DispatchOrder_AvailableToProcess"
		''' <summary>
		''' Passes Nothing as the second argument; UndoDispatchOrder_AvailableToProcess calls the
		''' same procedure with True. The screen refreshes whether or not the call succeeded.
		''' </summary>
		Friend Function DispatchOrder_AvailableToProcess() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True

				result = APSV.DataLayer.DispatchOrder_AvailableToProcess.Execute(
				.DispatchOrderID, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				_cfg.Refresh()

				Return success
			End With
		End Function
#End Region

#Region "DispatchOrder_Cancel"
		''' <summary>
		''' Answering No returns False before any data-layer call. Then the order is cancelled,
		''' order totals are recalculated, and sales order line totals are recalculated. A failure
		''' in either of the first two steps refreshes, returns False and skips the rest. A failure
		''' in the third still reaches the final refresh and returns False.
		''' </summary>
		Friend Function DispatchOrder_Cancel() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True
				Dim confirm As String = "Are you sure you want to cancel this Dispatch Order?"

				If Not String.IsNullOrEmpty(confirm) Then
					If MessageBoxHelper.ShowYesNo(confirm) = System.Windows.Forms.DialogResult.No Then Return False
				End If

				result = APSV.DataLayer.DispatchOrder_Cancel.Execute(.DispatchOrderID)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
					_cfg.Refresh()
					Return False
				End If

				result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(
				.DispatchOrderID, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
					_cfg.Refresh()
					Return False
				End If

				result = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				_cfg.Refresh()

				Return success
			End With
		End Function
#End Region

#Region "DispatchOrder_Complete"
		''' <summary>
		''' Unlike cancel, the totals recalculation runs even when completion failed, so the user
		''' may see two messages. The method returns False if either step failed.
		''' </summary>
		Friend Function DispatchOrder_Complete() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True

				result = APSV.DataLayer.DispatchOrder_Complete.Execute(
				.DispatchOrderID, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(
				.DispatchOrderID, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				_cfg.Refresh()

				Return success
			End With
		End Function
#End Region

#Region "DispatchOrder_UnComplete"
		''' <summary>
		''' Calls the completion procedure with True as its second argument, then recalculates
		''' totals whatever that call returned.
		''' </summary>
		Friend Function DispatchOrder_UnComplete() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True

				result = APSV.DataLayer.DispatchOrder_Complete.Execute(
				.DispatchOrderID, True)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(
				.DispatchOrderID, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				_cfg.Refresh()

				Return success
			End With
		End Function
#End Region


#Region "PostSave"
		''' <summary>
		''' Only recalculates totals and does not refresh; MainSaveButton_Click refreshes
		''' afterwards.
		''' </summary>
		Friend Function PostSave() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True

				result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(
				.DispatchOrderID, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				Return success
			End With
		End Function
#End Region
		''' <summary>
		''' The counterpart of DispatchOrder_AvailableToProcess: the same procedure is called with
		''' True, and the screen is refreshed afterwards.
		''' </summary>
		Friend Function UndoDispatchOrder_AvailableToProcess() As Boolean
			With _cfg.Fields
				Dim result As GALROREN.Common.DAL.Framework.ProcResult
				Dim success As Boolean = True

				result = APSV.DataLayer.DispatchOrder_AvailableToProcess.Execute(
				.DispatchOrderID, True)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				_cfg.Refresh()

				Return success
			End With
		End Function

		''' <summary>
		''' Fetches the row's FileRef record, downloads the stored file into the user's Downloads
		''' folder, and opens that folder. Without a FileRefID it returns a validation result whose
		''' text reads "An error occurred while downloading the file:", two new lines, then "* This
		''' file has no FileRefID".
		''' </summary>
		Function DispatchOrderFileGrid_DownloadFileButton_Action(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult
			With _cfg.Fields
				Dim fileRefID As Integer? = DirectCast(row.Value(Fields.DispatchOrderFileGrid_Columns.FileRefID), Integer?)
				' Built from the user profile path with a trailing backslash, so the download
				' target is the Downloads folder under the profile.
				Dim downloadFolder As String = String.Format("{0}\Downloads\", Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))
				Dim result As GALROREN.Common.DAL.Framework.CacheItem = Nothing

				If Not fileRefID.HasValue Then
					Return New GALROREN.Common.Structures.CustomMethodValidation(String.Format("{0} downloading the file:{1}{2}{3} This file has no FileRefID",
																	   "An error occurred while",
																	   vbNewLine,
																	   vbNewLine,
																	   "*"
																	   ))
				End If

				result = APSV.DataLayer.FileRef.Get(fileRefID, Nothing)
				If Not result.Success Then Return New GALROREN.Common.Structures.CustomMethodError(result)
				' The lookup must return exactly one row, because the storage name, file name and
				' extension are read from Rows(0).
				If Not GALROREN.Common.Helpers.GeneralHelpers.IsSingleRow(result.Data) Then Return New GALROREN.Common.Structures.CustomMethodSingleRowDataError(result)
				Dim JobResult As GALROREN.Common.Structures.JobHelperResult = (New GALROREN.Common.Helpers.BlobStorageHelper(5, Nothing).DownloadFile(result.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME),
																																	   result.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILENAME),
																																	   result.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION),
																																	   downloadFolder,
																																	   Nothing))
				' Only a critical error stops here; with any other JobResult the folder is still
				' opened and success is returned.
				If JobResult.IsCriticalError Then Return New Structures.CustomMethodError(JobResult)
				' Windows explore the downloaded folder
				MainFormHelpers.ViewFolder(downloadFolder)

				Return New Structures.CustomMethodSuccess()
			End With
		End Function
	End Class

End Namespace
