' Holds the screen-specific hooks run around initialisation and saving, working on the same
' Configuration fields as BusinessLogic. PostInitialise loads one row of asset counts for the
' current stock location and turns each non-zero count into a warning line. It also stores the
' three pending counts that Main_PreSave later quotes, and it preselects a combo answer in one
' case. Main_PreSave builds a confirmation prompt from the chosen answer and those counts, and
' returns a cancel result when the user answers No.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace StocktakeStockLocation_StockCageComplete.Editor
Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Requires StocktakeStockLocationID to be set, because the count lookup is keyed on it.
    ''' </summary>
    Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            '23/06/2023 Pending Assets
            Dim cacheItemResult As Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.Get(.StocktakeStockLocationID)
            ' A failed lookup is returned as an error result, and no fields are changed.
            If Not cacheItemResult.Success Then Return New CustomMethodError(cacheItemResult)
            ' Exactly one row is expected; every later read uses row 0.
            If Not cacheItemResult.IsSingleRow Then Return New CustomMethodSingleRowDataError(cacheItemResult)

            Dim strWarningMessage As String = Nothing
            ' Each non-zero count adds one line: the Chr(149) prefix, the count, a label and a
            ' line break. Example: FOUNDINASSETAUDITCOUNT 2 and PENDINGCOUNT 3 give two lines, and
            ' PendingCount becomes 3.
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.FOUNDINASSETAUDITCOUNT) > 0 Then strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.FOUNDINASSETAUDITCOUNT)} Found Audit Asset(s){vbCrLf}"
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.EXPECTEDINVALIDASSETCOUNT) > 0 Then strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.EXPECTEDINVALIDASSETCOUNT)} Expected Invalid Asset(s){vbCrLf}"
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINASSETAUDITCOUNT) > 0 Then
                strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINASSETAUDITCOUNT)} Pending Audit Asset(s){vbCrLf}"
                ' Only the three pending counts are kept in fields, because only they are quoted
                ' in the save prompt; a zero count leaves its field unchanged.
                .PendingInAssetAuditCount = New Integer?(cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINASSETAUDITCOUNT))
            End If
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINVALIDASSETCOUNT) > 0 Then
                strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINVALIDASSETCOUNT)} Pending Invalid Asset(s){vbCrLf}"
                .PendingInvalidAssetCount = New Integer?(cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINVALIDASSETCOUNT))
            End If
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.EXPECTEDCOUNT) > 0 Then strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.EXPECTEDCOUNT)} Expected Asset(s){vbCrLf}"
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.UNEXPECTEDCOUNT) > 0 Then strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.UNEXPECTEDCOUNT)} Unexpected Asset(s){vbCrLf}"
            If cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGCOUNT) > 0 Then
                strWarningMessage &= $"{Chr(149)} {cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGCOUNT)} Pending Asset(s){vbCrLf}"
                .PendingCount = New Integer?(cacheItemResult.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGCOUNT))
            End If

            ' If every count is zero, the message is still Nothing when it is assigned.
            .WarningMessageTextBox.Value = strWarningMessage

            ' Preselects answer 4 only when HasPending is True and both flags are exactly False;
            ' selecting it may also raise the combo's change handler in BusinessLogic.
            If .HasPending = True AndAlso .IsAssetAudit = False AndAlso .IsDispatchPalletAssetWithReSort = False Then .YNAnswerIDComboBox.SelectedValue = 4
            ' Only the caption changes for dispatch pallets; the warning text is built the same
            ' way.
            If .IsDispatchPalletAssetWithReSort = True Then .WarningMessageTextBox_Label.Caption = "Dispatch Pallet Summary:"

            Return New CustomMethodSuccess '23/06/2023 Pending Assets
        End With
    End Function

    ''' <summary>
    ''' Called by MainSaveButton_Click after the binder's pre-save passes; the save goes ahead only
    ''' if this returns a successful result.
    ''' </summary>
    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' The wording depends only on IsDispatchPalletAssetWithReSort.
            Dim msg As String = $"Are you sure you want to complete the stocktake for this {If(.IsDispatchPalletAssetWithReSort = True, "Dispatch Pallet", "Stock Cage")}?"

            ' Answer 4 lists the pending counts as "will be marked", and any other value,
            ' including none, lists them as "will NOT be marked".
            If .YNAnswerIDComboBox.SelectedValue = 4 Then
                ' If a count is Nothing, the comparison is Nothing and its line is left out, so
                ' only counts that were stored appear.
                If .PendingInAssetAuditCount > 0 Then msg &= $"{vbCrLf}* {.PendingInAssetAuditCount} Pending Audit Asset(s) will be marked as Missing"
                If .PendingInvalidAssetCount > 0 Then msg &= $"{vbCrLf}* {.PendingInvalidAssetCount} Pending Invalid Asset(s) will be marked as Missing"
                If .PendingCount > 0 Then msg &= $"{vbCrLf}* {.PendingCount} Pending Asset(s) will be marked as Missing"
            Else
                If .PendingInAssetAuditCount > 0 Then msg &= $"{vbCrLf}* {.PendingInAssetAuditCount} Pending Audit Asset(s) will NOT be marked as Missing"
                If .PendingInvalidAssetCount > 0 Then msg &= $"{vbCrLf}* {.PendingInvalidAssetCount} Pending Invalid Asset(s) will NOT be marked as Missing"
                If .PendingCount > 0 Then msg &= $"{vbCrLf}* {.PendingCount} Pending Asset(s) will NOT be marked as Missing"
            End If

            ' Answering No returns a cancel result instead of success, which ends the save before
            ' anything is written.
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then Return New CustomMethodCancel
        End With

        Return New CustomMethodSuccess
    End Function

End Class

End Namespace
