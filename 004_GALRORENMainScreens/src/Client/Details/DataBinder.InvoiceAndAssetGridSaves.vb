' Saves pending edits from four client grids through the data layer, one grid per function, and
' records per-row outcomes so the screen can show which rows failed. Each function does nothing
' unless its grid is dirty; otherwise it resets the grid's counters, sends each qualifying row to
' a data-layer call, and tallies the result. The invoice line type grid has only an update pass.
' The other three first delete rows flagged deleted, then save rows flagged changed and not
' deleted. A failed row gets error text and an error flag, is copied into the grid's ErrorData
' table, and counts toward ErrorCount, which feeds the IsSuccess value each function returns.
Imports RalnoRo.WinForms.Controls
Imports CP = RalnoRo.WinForms.Controls.Panels
Imports DC = RalnoRo.WinForms.Controls.ExtensionMethods.Controls
Imports CG = RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers

Namespace Client.Details
    Partial Public Class DataBinder

#Region "Save Grids"

        ''' <summary>
        ''' Writes only the selected state of each changed invoice line type for the client. There
        ''' is no delete pass, and the query skips deleted rows, so a row flagged deleted is never
        ''' sent anywhere by this method.
        ''' </summary>
        Public Function ClientInvoiceLineTypeGrid_Save() As Boolean
            Dim screenFields = _cfg.Fields
            If screenFields.ClientInvoiceLineTypeGrid.IsDirty Then
                ' Counters are zeroed before the loop so that SuccessCount and ErrorCount describe
                ' only this save run and not an earlier one.
                screenFields.ClientInvoiceLineTypeGrid.ResetCounts()

                ' A row is picked only when its changed flag is true and its deleted flag is
                ' false. Rows the user never touched make no data-layer call.
                For Each changedRow In (From r In screenFields.ClientInvoiceLineTypeGrid.Data
                    Where r.Field(Of Boolean?)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' The three values are passed as the nullable types read from the row; nothing
                    ' is defaulted here.
                    Dim result = APSV.DataLayer.ClientInvoiceLineType_IsSelected.Execute(changedRow.Field(Of Integer?)(ClientInvoiceLineType_GridList.Fields.CLIENTID), changedRow.Field(Of Integer?)(ClientInvoiceLineType_GridList.Fields.INVOICELINETYPEID), changedRow.Field(Of Boolean?)(ClientInvoiceLineType_GridList.Fields.ISSELECTED))
                    If Not result.Success Then
                        ' Only non-validation failures are logged. A validation failure reaches
                        ' the user only through the row's error text and flag set below.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        changedRow.SetField(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' ErrorData is created on the first failure by cloning Data, which copies
                        ' the columns but no rows, so ImportRow gets a matching schema. If every
                        ' row succeeds, ErrorData is left as it was. This method does not clear
                        ' it.
                        If screenFields.ClientInvoiceLineTypeGrid.ErrorData Is Nothing Then screenFields.ClientInvoiceLineTypeGrid.ErrorData = screenFields.ClientInvoiceLineTypeGrid.Data.Clone()
                        screenFields.ClientInvoiceLineTypeGrid.ErrorData.ImportRow(changedRow)

                        ' Each row adds exactly one to either ErrorCount or SuccessCount, so their
                        ' sum equals the number of rows sent.
                        screenFields.ClientInvoiceLineTypeGrid.ErrorCount +=1
                    Else
                        screenFields.ClientInvoiceLineTypeGrid.SuccessCount += 1
                    End If
                Next

            End If
            ' When the grid is not dirty, no call is made and IsSuccess is returned with the
            ' counts left from any earlier run.
            Return screenFields.ClientInvoiceLineTypeGrid.IsSuccess

        End Function

        ''' <summary>
        ''' Runs a delete pass and then a save pass over the same grid. Both passes share one set of
        ''' counters and one ErrorData table, so failures from both end up together.
        ''' </summary>
        Public Function ClientInvoiceGroupGrid_Save() As Boolean

            Dim screenFields = _cfg.Fields
            If screenFields.ClientInvoiceGroupGrid.IsDirty Then
                screenFields.ClientInvoiceGroupGrid.ResetCounts()

                'Remove Here
                For Each deletedRow In (From r In screenFields.ClientInvoiceGroupGrid.Data
                                        Where r.Field(Of Boolean?)(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' A delete needs only the group's id. A row whose delete fails stays in Data,
                    ' with its error text and flag set.
                    Dim result = APSV.DataLayer.ClientInvoiceGroup.Delete(deletedRow.Field(Of Integer?)(ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID))
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        deletedRow.SetField(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' A row can only be imported here once, because the save pass below
                        ' excludes deleted rows and so cannot import it again.
                        If screenFields.ClientInvoiceGroupGrid.ErrorData Is Nothing Then screenFields.ClientInvoiceGroupGrid.ErrorData = screenFields.ClientInvoiceGroupGrid.Data.Clone()
                        screenFields.ClientInvoiceGroupGrid.ErrorData.ImportRow(deletedRow)

                        screenFields.ClientInvoiceGroupGrid.ErrorCount +=1
                    Else
                       screenFields.ClientInvoiceGroupGrid.SuccessCount += 1
                    End If
                Next

                'Insert/Update Here
                For Each changedRow In (From r In screenFields.ClientInvoiceGroupGrid.Data
                    Where r.Field(Of Boolean?)(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' A null active flag is sent as False through GetValueOrDefault. The id, name
                    ' and description are passed as read, even when empty or null.
                    Dim result = APSV.DataLayer.ClientInvoiceGroup.Save(changedRow.Field(Of Integer?)(ClientInvoiceGroup.Fields.CLIENTID), changedRow.Field(Of Integer?)(ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID), changedRow.Field(Of String)(ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME), changedRow.Field(Of String)(ClientInvoiceGroup.Fields.DESCRIPTION), changedRow.Field(Of Boolean?)(ClientInvoiceGroup.Fields.ISACTIVE).GetValueOrDefault)
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        changedRow.SetField(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If screenFields.ClientInvoiceGroupGrid.ErrorData Is Nothing Then screenFields.ClientInvoiceGroupGrid.ErrorData = screenFields.ClientInvoiceGroupGrid.Data.Clone()
                        screenFields.ClientInvoiceGroupGrid.ErrorData.ImportRow(changedRow)

                        screenFields.ClientInvoiceGroupGrid.ErrorCount +=1
                    Else
                        screenFields.ClientInvoiceGroupGrid.SuccessCount += 1
                    End If
                Next

            End If
            ' Example: three rows flagged deleted, one of which fails, plus two changed rows that
            ' both save. The result is ErrorCount 1, SuccessCount 4, and ErrorData holding the one
            ' failed row.
            Return screenFields.ClientInvoiceGroupGrid.IsSuccess

        End Function

        ''' <summary>
        ''' Follows the same delete-then-save order as the invoice group grid, using the asset model
        ''' calls and columns. Only the arguments passed to the data layer differ.
        ''' </summary>
        Public Function ClientAssetModelGrid_Save() As Boolean

            Dim screenFields = _cfg.Fields
            If screenFields.ClientAssetModelGrid.IsDirty Then
                screenFields.ClientAssetModelGrid.ResetCounts()

                'Remove Here
                For Each deletedRow In (From r In screenFields.ClientAssetModelGrid.Data
                                        Where r.Field(Of Boolean?)(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' A delete is keyed only by the client asset model id.
                    Dim result = APSV.DataLayer.ClientAssetModel.Delete(deletedRow.Field(Of Integer?)(ClientAssetModel.Fields.CLIENTASSETMODELID))
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        deletedRow.SetField(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' This ErrorData belongs to this grid only. A failure here does not touch
                        ' the other grids' error tables or counts.
                        If screenFields.ClientAssetModelGrid.ErrorData Is Nothing Then screenFields.ClientAssetModelGrid.ErrorData = screenFields.ClientAssetModelGrid.Data.Clone()
                        screenFields.ClientAssetModelGrid.ErrorData.ImportRow(deletedRow)

                        screenFields.ClientAssetModelGrid.ErrorCount +=1
                    Else
                       screenFields.ClientAssetModelGrid.SuccessCount += 1
                    End If
                Next

                'Insert/Update Here
                For Each changedRow In (From r In screenFields.ClientAssetModelGrid.Data
                    Where r.Field(Of Boolean?)(Fields.ClientAssetModelGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' All four values are nullable integers passed unchanged, including the
                    ' maximum per stock layer. No default is applied as the group save does for
                    ' its active flag.
                    Dim result = APSV.DataLayer.ClientAssetModel.Save(changedRow.Field(Of Integer?)(ClientAssetModel.Fields.ASSETMODELID), changedRow.Field(Of Integer?)(ClientAssetModel.Fields.CLIENTASSETMODELID), changedRow.Field(Of Integer?)(ClientAssetModel.Fields.CLIENTID), changedRow.Field(Of Integer?)(ClientAssetModel.Fields.MAXASSETPERSTOCKLAYER))
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        changedRow.SetField(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If screenFields.ClientAssetModelGrid.ErrorData Is Nothing Then screenFields.ClientAssetModelGrid.ErrorData = screenFields.ClientAssetModelGrid.Data.Clone()
                        screenFields.ClientAssetModelGrid.ErrorData.ImportRow(changedRow)

                        screenFields.ClientAssetModelGrid.ErrorCount +=1
                    Else
                        screenFields.ClientAssetModelGrid.SuccessCount += 1
                    End If
                Next

            End If
            Return screenFields.ClientAssetModelGrid.IsSuccess

        End Function

        ''' <summary>
        ''' Uses the same delete-then-save sequence for badge labels, with the same error capture
        ''' and counting on failure.
        ''' </summary>
        Public Function ClientBadgeLabelGrid_Save() As Boolean

            Dim screenFields = _cfg.Fields
            If screenFields.ClientBadgeLabelGrid.IsDirty Then
                screenFields.ClientBadgeLabelGrid.ResetCounts()

                'Remove Here
                For Each deletedRow In (From r In screenFields.ClientBadgeLabelGrid.Data
                                        Where r.Field(Of Boolean?)(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' A delete is keyed only by the client badge label id.
                    Dim result = APSV.DataLayer.ClientBadgeLabel.Delete(deletedRow.Field(Of Integer?)(ClientBadgeLabel.Fields.CLIENTBADGELABELID))
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        deletedRow.SetField(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If screenFields.ClientBadgeLabelGrid.ErrorData Is Nothing Then screenFields.ClientBadgeLabelGrid.ErrorData = screenFields.ClientBadgeLabelGrid.Data.Clone()
                        screenFields.ClientBadgeLabelGrid.ErrorData.ImportRow(deletedRow)

                        screenFields.ClientBadgeLabelGrid.ErrorCount +=1
                    Else
                       screenFields.ClientBadgeLabelGrid.SuccessCount += 1
                    End If
                Next

                'Insert/Update Here
                For Each changedRow In (From r In screenFields.ClientBadgeLabelGrid.Data
                    Where r.Field(Of Boolean?)(Fields.ClientBadgeLabelGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not r.Field(Of Boolean?)(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED.ColumnName))
                    ' The save sends only three ids, which link a badge label to the client. No
                    ' other column of the row is written.
                    Dim result = APSV.DataLayer.ClientBadgeLabel.Save(changedRow.Field(Of Integer?)(ClientBadgeLabel.Fields.BADGELABELCLIENTID), changedRow.Field(Of Integer?)(ClientBadgeLabel.Fields.CLIENTBADGELABELID), changedRow.Field(Of Integer?)(ClientBadgeLabel.Fields.CLIENTID))
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        changedRow.SetField(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Lazy creation means that on a clean run ErrorData keeps whatever value
                        ' it held before this call.
                        If screenFields.ClientBadgeLabelGrid.ErrorData Is Nothing Then screenFields.ClientBadgeLabelGrid.ErrorData = screenFields.ClientBadgeLabelGrid.Data.Clone()
                        screenFields.ClientBadgeLabelGrid.ErrorData.ImportRow(changedRow)

                        screenFields.ClientBadgeLabelGrid.ErrorCount +=1
                    Else
                        screenFields.ClientBadgeLabelGrid.SuccessCount += 1
                    End If
                Next

            End If
            ' The caller gets this grid's IsSuccess. Whether the other grids saved has to be
            ' checked through their own functions.
            Return screenFields.ClientBadgeLabelGrid.IsSuccess

        End Function

#End Region

    End Class

End Namespace
