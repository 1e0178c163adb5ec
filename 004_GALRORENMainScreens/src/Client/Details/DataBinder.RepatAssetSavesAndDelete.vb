' Persists pending edits to the repat asset model group grid and the model group item grid, and
' deletes the client shown on the details screen. Each grid save runs only when its grid is dirty
' and resets the grid's counters first. It then sends each row flagged as deleted to the data
' layer's delete call, and after that each changed, non-deleted row to its save call. A failed row
' gets its error text and flag set and is copied into the grid's ErrorData table, while success
' and error counters track the outcome. The client delete reports a failure through a message box
' instead.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports System.Data
Imports GALROREN.Common.Framework


Namespace Client.Details
Partial Public Class DataBinder


#Region "Save"

	''' <summary>
	''' Returns the grid's IsSuccess after processing. When the grid is not dirty, no rows are sent
	''' and the counters are not reset, so the value comes from their earlier state.
	''' </summary>
	Public Function ModelGroup_RepatAssetGrid_Save() As Boolean

		With _cfg.Fields

			If .ModelGroup_RepatAssetGrid.IsDirty = True Then
				' Clears counts from any earlier pass so they describe only this save. For
				' example, four rows with one failed delete end with SuccessCount 3 and ErrorCount
				' 1.
				.ModelGroup_RepatAssetGrid.ResetCounts()

				'---First, handle any deleted records.

				For Each deletedRow As DataRow In .ModelGroup_RepatAssetGrid.Data.AsEnumerable.Where(Function(dr) dr.Field(Of Boolean?)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True).Select(Function(dr) dr)

					' Each row marked deleted is removed by its model group ID, and a Nothing
					' deleted flag counts as not deleted. A failure does not stop the loop, so the
					' remaining rows are still tried.
					Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.ModelGroup.Delete(
																deletedRow.Field(Of Integer?)(Silos.ModelGroup.Fields.MODELGROUPID),
																Nothing)

					If procResult.Success = False Then
						' Only non-validation failures are logged, but validation failures still
						' mark the row below.
						If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", "ModelGroup_RepatAssetGrid_Save")
						deletedRow.SetField(Of String)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
						deletedRow.SetField(Of Boolean)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If .ModelGroup_RepatAssetGrid.ErrorData Is Nothing Then
							' Clone copies the table's structure without its rows, so ErrorData
							' starts empty and is created only on the first failure.
							.ModelGroup_RepatAssetGrid.ErrorData = .ModelGroup_RepatAssetGrid.Data.Clone
						End If
						' The error columns are set before ImportRow so that the copied row
						' carries the message and the flag.
						.ModelGroup_RepatAssetGrid.ErrorData.ImportRow(deletedRow)
						.ModelGroup_RepatAssetGrid.ErrorCount += 1
					Else
						.ModelGroup_RepatAssetGrid.SuccessCount += 1
					End If

				Next

				'---Then handle inserts/updates.

				For Each changedRow As DataRow In .ModelGroup_RepatAssetGrid.Data.AsEnumerable.Where(Function(cr) If(cr.Field(Of Boolean?)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True, False)).Select(Function(cr) cr)

					' The filter's nullable comparison is coalesced to False, so only rows whose
					' changed flag is True reach this call. A Nothing in any of the three flag
					' columns is sent as False through GetValueOrDefault.
					Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.ModelGroup.Save(
									changedRow.Field(Of Integer?)(Silos.ModelGroup.Fields.ASSETTYPEID),
									changedRow.Field(Of Integer?)(Silos.ModelGroup.Fields.CLIENTID),
											changedRow.Field(Of Integer?)(Silos.ModelGroup.Fields.MODELGROUPID),
											changedRow.Field(Of String)(Silos.ModelGroup.Fields.MODELGROUPNAME),
											changedRow.Field(Of Integer?)(Silos.ModelGroup.Fields.SERVICECONTRACTID),
									changedRow.Field(Of Boolean?)(Silos.ModelGroup.Fields.ISFOREIGNASSETMODELGROUP).GetValueOrDefault,
											changedRow.Field(Of Boolean?)(Silos.ModelGroup.Fields.ISREPATASSETMODELGROUP).GetValueOrDefault,
											changedRow.Field(Of Boolean?)(Silos.ModelGroup.Fields.ISACTIVE).GetValueOrDefault)

					If procResult.Success = False Then
						If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", "ModelGroup_RepatAssetGrid_Save")
						changedRow.SetField(Of String)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
						changedRow.SetField(Of Boolean)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If .ModelGroup_RepatAssetGrid.ErrorData Is Nothing Then
							.ModelGroup_RepatAssetGrid.ErrorData = .ModelGroup_RepatAssetGrid.Data.Clone
						End If
						.ModelGroup_RepatAssetGrid.ErrorData.ImportRow(changedRow)
						.ModelGroup_RepatAssetGrid.ErrorCount += 1
					Else
						.ModelGroup_RepatAssetGrid.SuccessCount += 1
					End If

				Next

			End If


			Return .ModelGroup_RepatAssetGrid.IsSuccess

		End With

	End Function


	''' <summary>
	''' Follows the same delete-then-save pass as the model group grid. Rows are keyed by model
	''' group item ID, and the save sends the asset model and model group IDs.
	''' </summary>
	Public Function ModelGroupItem_RepatAssetGrid_Save() As Boolean

		With _cfg.Fields

			If .ModelGroupItem_RepatAssetGrid.IsDirty = True Then
				.ModelGroupItem_RepatAssetGrid.ResetCounts()

				'---First, handle any deleted records.

				For Each deletedRow As DataRow In .ModelGroupItem_RepatAssetGrid.Data.AsEnumerable.Where(Function(dr) dr.Field(Of Boolean?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True).Select(Function(dr) dr)

					Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.ModelGroupItem.Delete(
																deletedRow.Field(Of Integer?)(Silos.ModelGroupItem.Fields.MODELGROUPITEMID),
																Nothing)

					If procResult.Success = False Then
						If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", "ModelGroupItem_RepatAssetGrid_Save")
						deletedRow.SetField(Of String)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
						deletedRow.SetField(Of Boolean)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If .ModelGroupItem_RepatAssetGrid.ErrorData Is Nothing Then
							.ModelGroupItem_RepatAssetGrid.ErrorData = .ModelGroupItem_RepatAssetGrid.Data.Clone
						End If
						.ModelGroupItem_RepatAssetGrid.ErrorData.ImportRow(deletedRow)
						.ModelGroupItem_RepatAssetGrid.ErrorCount += 1
					Else
						.ModelGroupItem_RepatAssetGrid.SuccessCount += 1
					End If

				Next

				'---Then handle inserts/updates.

				For Each changedRow As DataRow In .ModelGroupItem_RepatAssetGrid.Data.AsEnumerable.Where(Function(cr) If(cr.Field(Of Boolean?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True, False)).Select(Function(cr) cr)

					' The last argument is passed as Nothing, as is the second argument of the
					' delete call above.
					Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.ModelGroupItem.Save(
											changedRow.Field(Of Integer?)(Silos.ModelGroupItem.Fields.ASSETMODELID),
										changedRow.Field(Of Integer?)(Silos.ModelGroupItem.Fields.MODELGROUPID),
												   changedRow.Field(Of Integer?)(Silos.ModelGroupItem.Fields.MODELGROUPITEMID),
												   Nothing)

					If procResult.Success = False Then
						If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", "ModelGroupItem_RepatAssetGrid_Save")
						changedRow.SetField(Of String)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
						changedRow.SetField(Of Boolean)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						If .ModelGroupItem_RepatAssetGrid.ErrorData Is Nothing Then
							.ModelGroupItem_RepatAssetGrid.ErrorData = .ModelGroupItem_RepatAssetGrid.Data.Clone
						End If
						.ModelGroupItem_RepatAssetGrid.ErrorData.ImportRow(changedRow)
						.ModelGroupItem_RepatAssetGrid.ErrorCount += 1
					Else
						.ModelGroupItem_RepatAssetGrid.SuccessCount += 1
					End If

				Next

			End If


			Return .ModelGroupItem_RepatAssetGrid.IsSuccess

		End With

	End Function


#End Region

#Region "Delete"

	''' <summary>
	''' Deletes the client whose ID is held in _cfg.Fields and returns True on success. On failure
	''' it logs non-validation errors, shows the user message in a message box and returns False,
	''' leaving grid rows untouched.
	''' </summary>
	Public Function Delete() As Boolean

		Dim retProc As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.Client.Delete(_cfg.Fields.ClientID)

		If retProc.Success Then
			Return True
		Else
			If retProc.IsNotValidation Then MainForm.LogScreenProcResultError(retProc, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", "Delete")
			MessageBoxHelper.ShowOK(retProc.UserErrorMessage(Nothing, Nothing), False)
			Return False
		End If

	End Function


#End Region

End Class
End Namespace
