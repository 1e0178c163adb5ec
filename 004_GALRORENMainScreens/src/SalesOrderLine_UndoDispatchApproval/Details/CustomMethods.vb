' Drives the screen for undoing dispatch approval on sales order lines. A bulk button undoes
' approval for everything matching the current filters, and a pre-save/post-save pair handles the
' grid rows the user ticked. Each path asks for a Yes/No confirmation before any data change.
' After undoing, it recalculates sales order line totals and then the dispatch order's totals,
' stopping at the first failed data-layer call and returning it as a CustomMethodError. All state
' comes from the Configuration given to the constructor, whose Fields expose the screen's controls
' and grid.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL

Namespace SalesOrderLine_UndoDispatchApproval.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set once in the constructor and used by every handler for field access, and by the
        ''' button handler for Refresh.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The count in the prompt is the grid's current row count, while the server call receives
        ''' the filter values and the screen's order IDs rather than the rows themselves.
        ''' </summary>
        Friend Function SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
            Dim fields = _cfg.Fields

            Dim rowCount = fields.SalesOrderLine_UndoDispatchApprovalGrid.Data.Rows.Count

            ' Any answer other than Yes returns CustomMethodCancel before anything is changed.
            If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to undo Dispatch Approval for {0} Asset(s)?", rowCount), False) <> DialogResult.Yes Then
                Return New CustomMethodCancel
            End If

            ' Text filters are passed through CStr, and combo filters pass SelectedValue as is.
            ' The two storage checkboxes pass IsChecked.Value.
            Dim pr = Helpers.APSV.DataLayer.SalesOrderLine_UndoApproveAllForDispatch.Execute(fields.AssetModelIDFilterComboBox.SelectedValue,
                                                                                             CStr(fields.AssetSerialNoFilterTextBox.Value),
                                                                                             fields.AssetTypeIDFilterComboBox.SelectedValue,
                                                                                             fields.DispatchApprovedDateFilterDatePicker.Value,
                                                                                             fields.DispatchOrderID,
                                                                                             fields.IsInStorageFilterCheckBox.IsChecked.Value,
                                                                                             fields.IsNotInStorageFilterCheckBox.IsChecked.Value,
                                                                                             fields.LocationIDFilterComboBox.SelectedValue,
                                                                                             fields.ManufacturerIDFilterComboBox.SelectedValue,
                                                                                             fields.SalesOrderID,
                                                                                             fields.RepatAssetDecisionIDFilterComboBox.SelectedValue,
                                                                                             CStr(fields.HandlingUnitStockLocationNameFilterTextBox.Value),
                                                                                             fields.CriticalFailureCategoryIDFilterComboBox.SelectedValue,
                                                                                             fields.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                                             CStr(fields.StockLocationNameFilterTextBox.Value),
                                                                                             fields.DispatchApprovedByUIDFilterComboBox.SelectedValue)

            If Not pr.Success Then Return New CustomMethodError(pr)

            ' Totals are recalculated only after the undo succeeded. If this or the next call
            ' fails, an error is returned even though the undo itself has already been applied.
            pr = Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True, Nothing, Nothing)
            If Not pr.Success Then Return New CustomMethodError(pr)

            pr = Helpers.APSV.DataLayer.DispatchOrder_CalcTotals.Execute(fields.DispatchOrderID, False, Nothing)
            If Not pr.Success Then Return New CustomMethodError(pr)

            MessageBoxHelper.ShowOK(String.Format("Dispatch Approval has been un-done for {0} Asset(s)", rowCount), False)

            ' Refresh runs only when all three calls succeeded, after the confirmation message.
            _cfg.Refresh()

            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Counts only the grid rows whose ISSELECTED column is True. For example, 12 rows with 3
        ''' ticked prompts about 3 Asset(s). Nothing is changed here, and declining returns
        ''' CustomMethodCancel.
        ''' </summary>
        Friend Function SalesOrderLine_UndoDispatchApproval_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
            Dim fields = _cfg.Fields
            Dim selectedAssets As Data.DataTable = Helpers.GeneralHelpers.Filter(fields.SalesOrderLine_UndoDispatchApprovalGrid.Data, Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ISSELECTED, True)
            If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to undo Dispatch Approval for {0} Asset(s)?", selectedAssets.Rows.Count), False) <> DialogResult.Yes Then
                Return New CustomMethodCancel
            End If
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Reruns the same two totals calculations as the button path, then reports the grid's
        ''' outcome without calling Refresh.
        ''' </summary>
        Friend Function SalesOrderLine_UndoDispatchApproval_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult
            Dim fields = _cfg.Fields

            Dim pr = Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True, Nothing, Nothing)
            If Not pr.Success Then Return New CustomMethodError(pr)

            pr = Helpers.APSV.DataLayer.DispatchOrder_CalcTotals.Execute(fields.DispatchOrderID, False, Nothing)
            If Not pr.Success Then Return New CustomMethodError(pr)

            Dim message As String = String.Format("Dispatch Approval has been undone for {0} Asset(s)", fields.SalesOrderLine_UndoDispatchApprovalGrid.SuccessCount)

            ' With 5 successes and 2 failures, the message reads "…undone for 5 Asset(s)", then a
            ' blank line, then "…failed for 2 Asset(s)".
            If fields.SalesOrderLine_UndoDispatchApprovalGrid.HasError Then
                message &= String.Format("{0}Undo Dispatch Approval failed for {1} Asset(s)", vbCrLf & vbCrLf, fields.SalesOrderLine_UndoDispatchApprovalGrid.ErrorCount)
            End If
            MessageBoxHelper.ShowOK(message, False)

            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
