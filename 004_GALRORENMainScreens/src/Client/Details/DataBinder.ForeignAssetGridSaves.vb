' Saves pending edits from three client-detail grids to the data layer, one row per call. Each
' save function runs only when its grid reports unsaved edits. It clears the grid's counters, then
' sends deletions (for the two model-group grids) and then changed rows. A failed ProcResult
' writes the user message and error flag onto the row, copies the row into the grid's ErrorData
' table and raises ErrorCount; a success raises SuccessCount. The grid's IsSuccess, read after all
' rows are processed, is returned, so a caller can run the saves in turn and show the failed rows
' afterwards.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace Client.Details
Public Partial Class DataBinder


    ''' <summary>
    ''' Has only a save pass and no delete pass. Execute receives the asset type, client asset type
    ''' and client ids plus the selected flag, and nullable values are passed through unchanged.
    ''' </summary>
    Public Function ClientAssetTypeGrid_Save() As Boolean
        With _cfg.Fields
            ' When the grid is not dirty, no call is made and its counters are not reset, so the
            ' return reflects whatever state the grid already holds.
            If .ClientAssetTypeGrid.IsDirty Then
                ' Resetting first makes the counters describe only this run; for example, three
                ' changed rows with one failure end with ErrorCount 1 and SuccessCount 2.
                .ClientAssetTypeGrid.ResetCounts()


                ' The grid's bookkeeping flags are read by column name, while the values sent to
                ' the data layer are read by DAL field name. The same row must carry both sets of
                ' columns.
                For Each changedRow As DataRow In .ClientAssetTypeGrid.Data.AsEnumerable().Where(Function(row) _
                    row.Field(Of Boolean?)(Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                    row.Field(Of Boolean?)(Fields.ClientAssetTypeGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(row) row)
                    Dim result As ProcResult
                    result = DataLayer.ClientAssetType.Execute(
                        changedRow.Field(Of Integer?)(DAL.Silos.ClientAssetType_List.Fields.ASSETTYPEID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ClientAssetType_List.Fields.CLIENTASSETTYPEID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ClientAssetType_List.Fields.CLIENTID),
                        changedRow.Field(Of Boolean?)(DAL.Silos.ClientAssetType_List.Fields.ISSELECTED))
                    If Not result.Success Then
                        ' Only failures that are not validation failures are logged, tagged with
                        ' this method's name. Validation failures still mark the row below.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", NameOf(ClientAssetTypeGrid_Save))
                        ' The message and flag are written to the row before ImportRow, so the
                        ' copy in ErrorData carries them and the row left in Data is marked too.
                        changedRow.SetField(Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .ClientAssetTypeGrid.ErrorData Is Nothing Then
                            ' The error table is created lazily on the first failure. Clone copies
                            ' the columns but no rows, which gives ImportRow a matching schema.
                            .ClientAssetTypeGrid.ErrorData = .ClientAssetTypeGrid.Data.Clone()
                        End If
                        ' ImportRow adds a copy; the failed row stays in Data rather than moving.
                        .ClientAssetTypeGrid.ErrorData.ImportRow(changedRow)
                        .ClientAssetTypeGrid.ErrorCount += 1
                    Else
                        .ClientAssetTypeGrid.SuccessCount += 1
                    End If
                Next changedRow
            End If
            ' The result comes from the grid object, which holds the counters set above.
            Return .ClientAssetTypeGrid.IsSuccess
        End With
    End Function
    ''' <summary>
    ''' Runs two passes over the same table: deletions first, then saves. A row marked deleted is
    ''' handled only by the delete pass, because the save filter excludes it.
    ''' </summary>
    Public Function ModelGroup_ForeignAssetGrid_Save() As Boolean
        With _cfg.Fields
            If .ModelGroup_ForeignAssetGrid.IsDirty Then
                .ModelGroup_ForeignAssetGrid.ResetCounts()

                ' GetValueOrDefault treats a null deleted flag as False, so such rows are skipped
                ' here and left to the save pass's filter.
                For Each deletedRow As DataRow In .ModelGroup_ForeignAssetGrid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(row) row)
                    Dim result As ProcResult
                    ' Deletion is keyed on the model group id alone; the second argument is always
                    ' Nothing here.
                    result = DataLayer.ModelGroup.Delete(
                        deletedRow.Field(Of Integer?)(DAL.Silos.ModelGroup.Fields.MODELGROUPID), Nothing)
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", NameOf(ModelGroup_ForeignAssetGrid_Save))
                        deletedRow.SetField(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' Failures from the delete pass and the save pass share one ErrorData
                        ' table and one ErrorCount, whichever pass creates the table first.
                        If .ModelGroup_ForeignAssetGrid.ErrorData Is Nothing Then
                            .ModelGroup_ForeignAssetGrid.ErrorData = .ModelGroup_ForeignAssetGrid.Data.Clone()
                        End If
                        .ModelGroup_ForeignAssetGrid.ErrorData.ImportRow(deletedRow)
                        .ModelGroup_ForeignAssetGrid.ErrorCount += 1
                    Else
                        .ModelGroup_ForeignAssetGrid.SuccessCount += 1
                    End If
                Next deletedRow

                ' Selects rows flagged as changed but not flagged as deleted. A row that was both
                ' edited and deleted therefore gets only the delete call above.
                For Each changedRow As DataRow In .ModelGroup_ForeignAssetGrid.Data.AsEnumerable().Where(Function(row) _
                    row.Field(Of Boolean?)(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                    row.Field(Of Boolean?)(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(row) row)
                    Dim result As ProcResult
                    ' The three Boolean flags are collapsed with GetValueOrDefault, so a null cell
                    ' is sent as False, while the nullable ids and the name are passed as they
                    ' are.
                    result = DataLayer.ModelGroup.Save(
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroup.Fields.ASSETTYPEID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroup.Fields.CLIENTID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroup.Fields.MODELGROUPID),
                        changedRow.Field(Of String)(DAL.Silos.ModelGroup.Fields.MODELGROUPNAME),
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroup.Fields.SERVICECONTRACTID),
                        changedRow.Field(Of Boolean?)(DAL.Silos.ModelGroup.Fields.ISFOREIGNASSETMODELGROUP).GetValueOrDefault,
                        changedRow.Field(Of Boolean?)(DAL.Silos.ModelGroup.Fields.ISREPATASSETMODELGROUP).GetValueOrDefault,
                        changedRow.Field(Of Boolean?)(DAL.Silos.ModelGroup.Fields.ISACTIVE).GetValueOrDefault)
                    If Not result.Success Then
                        ' The logging and row-marking steps match the delete pass, so both kinds
                        ' of failure look alike in the grid and in ErrorData.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", NameOf(ModelGroup_ForeignAssetGrid_Save))
                        changedRow.SetField(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .ModelGroup_ForeignAssetGrid.ErrorData Is Nothing Then
                            .ModelGroup_ForeignAssetGrid.ErrorData = .ModelGroup_ForeignAssetGrid.Data.Clone()
                        End If
                        .ModelGroup_ForeignAssetGrid.ErrorData.ImportRow(changedRow)
                        .ModelGroup_ForeignAssetGrid.ErrorCount += 1
                    Else
                        .ModelGroup_ForeignAssetGrid.SuccessCount += 1
                    End If
                Next changedRow
            End If
            ' One Boolean covers both passes, so a delete failure and a save failure count the
            ' same way.
            Return .ModelGroup_ForeignAssetGrid.IsSuccess
        End With
    End Function
    ''' <summary>
    ''' Follows the same delete-then-save pattern as the model group grid, for the items that link
    ''' asset models to a model group.
    ''' </summary>
    Public Function ModelGroupItem_ForeignAssetGrid_Save() As Boolean
        With _cfg.Fields
            If .ModelGroupItem_ForeignAssetGrid.IsDirty Then
                .ModelGroupItem_ForeignAssetGrid.ResetCounts()

                ' As in the model group delete pass, a null deleted flag means the row is not
                ' deleted.
                For Each deletedRow As DataRow In .ModelGroupItem_ForeignAssetGrid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(row) row)
                    Dim result As ProcResult
                    ' Items are deleted by their own item id alone, with Nothing as the second
                    ' argument.
                    result = DataLayer.ModelGroupItem.Delete(
                        deletedRow.Field(Of Integer?)(DAL.Silos.ModelGroupItem.Fields.MODELGROUPITEMID), Nothing)
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", NameOf(ModelGroupItem_ForeignAssetGrid_Save))
                        deletedRow.SetField(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .ModelGroupItem_ForeignAssetGrid.ErrorData Is Nothing Then
                            .ModelGroupItem_ForeignAssetGrid.ErrorData = .ModelGroupItem_ForeignAssetGrid.Data.Clone()
                        End If
                        .ModelGroupItem_ForeignAssetGrid.ErrorData.ImportRow(deletedRow)
                        .ModelGroupItem_ForeignAssetGrid.ErrorCount += 1
                    Else
                        .ModelGroupItem_ForeignAssetGrid.SuccessCount += 1
                    End If
                Next deletedRow

                ' A row is saved only if it is flagged as changed and not flagged as deleted, so
                ' it never reaches both Delete and Save.
                For Each changedRow As DataRow In .ModelGroupItem_ForeignAssetGrid.Data.AsEnumerable().Where(Function(row) _
                    row.Field(Of Boolean?)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                    row.Field(Of Boolean?)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(row) row)
                    Dim result As ProcResult
                    ' Save receives the asset model, model group and item ids. The fourth argument
                    ' is always Nothing from this screen.
                    result = DataLayer.ModelGroupItem.Save(
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroupItem.Fields.ASSETMODELID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroupItem.Fields.MODELGROUPID),
                        changedRow.Field(Of Integer?)(DAL.Silos.ModelGroupItem.Fields.MODELGROUPITEMID),
                        Nothing)
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\DataBinder.vb", NameOf(ModelGroupItem_ForeignAssetGrid_Save))
                        changedRow.SetField(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' The table may already exist from a failure in the delete pass above or
                        ' from an earlier run, so rows are appended rather than replaced.
                        If .ModelGroupItem_ForeignAssetGrid.ErrorData Is Nothing Then
                            .ModelGroupItem_ForeignAssetGrid.ErrorData = .ModelGroupItem_ForeignAssetGrid.Data.Clone()
                        End If
                        .ModelGroupItem_ForeignAssetGrid.ErrorData.ImportRow(changedRow)
                        .ModelGroupItem_ForeignAssetGrid.ErrorCount += 1
                    Else
                        ' Every processed row raises exactly one of the two counters, so their sum
                        ' equals the number of rows sent in this run.
                        .ModelGroupItem_ForeignAssetGrid.SuccessCount += 1
                    End If
                Next changedRow
            End If
            ' Returns the item grid's IsSuccess as it stands after both passes have updated its
            ' counters.
            Return .ModelGroupItem_ForeignAssetGrid.IsSuccess
        End With
    End Function
End Class
End Namespace
