' Provides the custom behaviour for a screen that approves sales order lines for dispatch against
' one dispatch order. Approval runs either row by row through the grid save or for everything at
' once through the approve-all button. Both paths use PreSave, which checks the asset types and
' models against the dispatch order's remaining counts and then asks for confirmation, and
' PostSave, which recalculates the dispatch order totals and reports how many assets were
' approved. PostRefresh resets two filter combo boxes from screen values after a reload.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.RENNONOR
Imports System.Windows.Forms

Namespace SalesOrderLine_DispatchApproval.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Shared by every method. Each call reads Fields again, so filter values and grid data are
        ''' taken as they stand at that moment.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton_Click(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
            Dim cfg = _cfg.Fields

            ' Runs the same validation and confirmation used for selected rows, but over every
            ' grid row. Any result that is not a success is returned as is, and the approve-all
            ' procedure is not called.
            Dim previewResult = PreSave(isAll:=True)
            If Not previewResult.Success Then Return previewResult

            ' Passes the current value of each filter control along with the dispatch order, sales
            ' order, consignment client and repatriation flag. The two storage check boxes and
            ' IsRepatriation must hold a value here, because .Value is read directly.
            Dim result = DataLayer.SalesOrderLine_ApproveAllForDispatch.Execute(cfg.AssetModelIDFilterComboBox.SelectedValue,
                                                                                cfg.AssetSerialNoFilterTextBox.Value,
                                                                                cfg.AssetTypeIDFilterComboBox.SelectedValue,
                                                                                cfg.ConsignmentClientID,
                                                                                cfg.DispatchOrderID,
                                                                                cfg.FailureCategoryIDFilterComboBox.SelectedValue,
                                                                                cfg.FilterAssetMatchTypeIDFilterComboBox.SelectedValue,
                                                                                cfg.FilterAssetStatusIDFilterComboBox.SelectedValue,
                                                                                cfg.IsInStorageFilterCheckBox.IsChecked.Value,
                                                                                cfg.IsNotInStorageFilterCheckBox.IsChecked.Value,
                                                                                cfg.LocationIDFilterComboBox.SelectedValue,
                                                                                cfg.ManufacturerIDFilterComboBox.SelectedValue,
                                                                                cfg.OwnerClientIDFilterComboBox.SelectedValue,
                                                                                cfg.SalesOrderID,
                                                                                cfg.RepatAssetDecisionIDFilterComboBox.SelectedValue,
                                                                                cfg.HandlingUnitStockLocationNameFilterTextBox.Value,
                                                                                cfg.IsRepatriation.Value,
                                                                                cfg.StockLocationNameFilterTextBox.Value,
                                                                                cfg.ReturnReasonIDFilterComboBox.SelectedValue,
                                                                                cfg.ModelGroupIDFilterComboBox.SelectedValue,
                                                                                cfg.WorkflowTypeIDFilterComboBox.SelectedValue,
                                                                                cfg.ServiceContractIDFilterComboBox.SelectedValue)

            ' A failed procedure returns here, so PostSave does not recalculate totals and the
            ' screen is not refreshed.
            If Not result.Success Then Return New Structures.CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_DispatchApproval.Details\CustomMethods.vb")

            Dim postResult = PostSave(isAll:=True)
            If Not postResult.Success Then Return postResult

            ' Refresh comes after PostSave, so PostSave counts rows from the grid data as it was
            ' before reloading.
            _cfg.Refresh()

            Return New Structures.CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Saves one grid row by approving its sales order line against the screen's dispatch
        ''' order. The procedure result is returned unchanged to the caller.
        ''' </summary>
        Friend Function SalesOrderLine_DispatchApprovalGrid_GridSave(row As DataRow) As Framework.ProcResult
            Dim cfg = _cfg.Fields

            Return DataLayer.SalesOrderLine_ApproveDispatch.Execute(row.Field(Of Integer?)(Silos.SalesOrderLine_DispatchApprovalList.Fields.SALESORDERLINEID),
                                                                    cfg.DispatchOrderID,
                                                                    False)
        End Function

        ''' <summary>
        ''' Works on the selected grid rows, or on all rows when isAll is True. It returns a
        ''' validation result listing every problem found, a cancel result if the user answers No,
        ''' or a success result.
        ''' </summary>
        Friend Function PreSave(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing, Optional isAll As Boolean = False) As Structures.ICustomMethodResult
            Dim cfg = _cfg.Fields

            Dim data = cfg.SalesOrderLine_DispatchApprovalGrid.Data

            If Not isAll Then
                ' Only rows whose ISSELECTED column is True are checked and counted.
                data = Helpers.GeneralHelpers.Filter(data, Silos.SalesOrderLine_DispatchApprovalList.Fields.ISSELECTED, True)
            End If

            ' When IsSpecifiedSerialNo is set, the asset type and model checks are skipped
            ' entirely, but the confirmation prompt below is still shown.
            If Not cfg.IsSpecifiedSerialNo Then

                Dim errors As New List(Of String)

                Dim dispatchOrderAssetTypes = DataLayer.DispatchOrderAssetType_List.Get(cfg.DispatchOrderID)
                If Not dispatchOrderAssetTypes.Success Then Return New Structures.CustomMethodError(dispatchOrderAssetTypes, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_DispatchApproval.Details\CustomMethods.vb")

                ' Distinct asset type IDs on both sides: what the dispatch order allows versus
                ' what the rows being approved contain.
                Dim dispatchOrderAssetTypeIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer)(dispatchOrderAssetTypes.Data, Silos.DispatchOrderAssetType_List.Fields.ASSETTYPEID)
                Dim salesOrderlineAssetTypeIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer)(data, Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETTYPEID)

                ' Every asset type is checked before returning, so the user sees all problems in
                ' one message rather than only the first.
                For Each assetTypeID In salesOrderlineAssetTypeIDs
                    Dim assetTypeRet = DataLayer.AssetType.Get(assetTypeID)
                    If Not assetTypeRet.Success Then Return New Structures.CustomMethodError(assetTypeRet, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_DispatchApproval.Details\CustomMethods.vb")
                    ' The asset type lookup must return exactly one row, because its name is read
                    ' from the first row.
                    If Not assetTypeRet.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(assetTypeRet, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_DispatchApproval.Details\CustomMethods.vb")

                    Dim assetTypeName = assetTypeRet.Data.Rows(0).Field(Of String)(Silos.AssetType.Fields.ASSETTYPENAME)

                    If Not dispatchOrderAssetTypeIDs.Contains(assetTypeID) Then
                        errors.Add(String.Format("* {0} is not valid for this Dispatch Order",
                                                 assetTypeName))
                        ' Model and count checks are pointless for a type the dispatch order does
                        ' not list at all.
                        Continue For
                    End If

                    Dim dispatchOrderAssetTypeData = Helpers.GeneralHelpers.Filter(dispatchOrderAssetTypes.Data, Silos.DispatchOrderAssetType_List.Fields.ASSETTYPEID, assetTypeID)
                    Dim dispatchOrderModelIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(dispatchOrderAssetTypeData, Silos.DispatchOrderAssetType_List.Fields.ASSETMODELID)

                    Dim salesOrderLineAssetTypeData = Helpers.GeneralHelpers.Filter(data, Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETTYPEID, assetTypeID)

                    ' A Nothing as the first distinct model ID marks the asset type as allowing
                    ' any model, so the whole type is checked against a single remaining count.
                    If dispatchOrderModelIDs(0) Is Nothing Then
                        ' Asset Type has no specified models

                        Dim salesOrderLineCount As Integer? = salesOrderLineAssetTypeData.Rows.Count
                        ' The remaining count comes from the first dispatch order row for this
                        ' type. If it is Nothing, the nullable comparison below yields Nothing,
                        ' the If treats that as False, and no error is added.
                        Dim remainingCount = dispatchOrderAssetTypeData.Rows(0).Field(Of Integer?)(Silos.DispatchOrderAssetType_List.Fields.REMAININGASSETCOUNT)

                        ' For example, 5 rows of type Laptop against a remaining count of 3 adds
                        ' "* Laptop (Any Models): 5 > Remaining 3".
                        If salesOrderLineCount > remainingCount Then
                            errors.Add(String.Format("* {0} (Any Models): {1} > Remaining {2}",
                                                      assetTypeName,
                                                      salesOrderLineCount,
                                                      remainingCount))

                        End If

                    Else
                        ' Asset Type has specified models

                        For Each salesOrderLineModelID In Helpers.GeneralHelpers.DistinctValues(Of Integer?)(salesOrderLineAssetTypeData, Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELID)
                            ' Each distinct model on the rows falls into one of three cases:
                            ' listed on the dispatch order, a model the order does not list, or
                            ' rows with no model while the order lists specific models.
                            If dispatchOrderModelIDs.Contains(salesOrderLineModelID) Then
                                ' Model exists on this Dispatch Order

                                Dim salesOrderLineModelData = Helpers.GeneralHelpers.Filter(salesOrderLineAssetTypeData, Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELID, salesOrderLineModelID)

                                Dim salesOrderLineCount As Integer? = salesOrderLineModelData.Rows.Count

                                Dim dispatchOrderModelData = Helpers.GeneralHelpers.Filter(dispatchOrderAssetTypeData, Silos.DispatchOrderAssetType_List.Fields.ASSETMODELID, salesOrderLineModelID)

                                ' Only the first dispatch order row for the model is read, for
                                ' both its remaining count and its name.
                                Dim remainingCount = dispatchOrderModelData.Rows(0).Field(Of Integer?)(Silos.DispatchOrderAssetType_List.Fields.REMAININGASSETCOUNT)
                                Dim assetModelName = dispatchOrderModelData.Rows(0).Field(Of String)(Silos.DispatchOrderAssetType_List.Fields.ASSETMODELNAME)

                                ' For example, 4 rows of model X against a remaining count of 4
                                ' pass, while 5 rows would add an error.
                                If salesOrderLineCount > remainingCount Then
                                    errors.Add(String.Format("* {0} (Model {1}): {2} > Remaining {3}",
                                                             assetTypeName,
                                                             assetModelName,
                                                             salesOrderLineCount,
                                                             remainingCount))

                                End If

                            ElseIf salesOrderLineModelID IsNot Nothing Then
                                ' Model does NOT exist on this Dispatch Order

                                Dim salesOrderLineModelData = Helpers.GeneralHelpers.Filter(salesOrderLineAssetTypeData, Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELID, salesOrderLineModelID)

                                ' The model name is taken from the grid row, because the dispatch
                                ' order has no row for this model.
                                Dim assetModelName = salesOrderLineModelData.Rows(0).Field(Of String)(Silos.SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELNAME)

                                errors.Add(String.Format("* {0} (Model {1}) is not valid for this Dispatch Order",
                                                         assetTypeName,
                                                         assetModelName))

                            Else
                                ' Model does NOT exist on this Dispatch Order

                                errors.Add(String.Format("* {0} (without Model) is not valid for this Dispatch Order",
                                                         assetTypeName))

                            End If
                        Next

                    End If

                Next

                ' The collected errors are joined one per line under a heading, and nothing is
                ' confirmed or saved.
                If errors.Count > 0 Then Return New Structures.CustomMethodValidation(String.Format("Some Assets cannot be added to this Dispatch Order{0}{1}", vbCrLf, String.Join(vbCrLf, errors.ToArray)))

            End If

            ' The count in the prompt is the number of rows being approved, which is all rows or
            ' only the selected ones.
            Dim msg = String.Format("Are you sure you want to approve {0} Asset(s) for dispatch?", data.Rows.Count)

            ' Rows flagged ISALLCRITICALFAIL are not blocked; they only add a warning line to the
            ' prompt.
            Dim criticalFailCount = Helpers.GeneralHelpers.Filter(data, Silos.SalesOrderLine_DispatchApprovalList.Fields.ISALLCRITICALFAIL, True).Rows.Count
            If criticalFailCount > 0 Then
                msg += String.Format("{0}* {1} Asset(s) have a critical failure", vbCrLf, criticalFailCount)
            End If

            ' Answering No returns a cancel result; answering Yes returns success.
            If MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then Return New Structures.CustomMethodCancel

            Return New Structures.CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Runs after saving. It recalculates the dispatch order totals first, then shows a summary
        ''' of approved and failed assets.
        ''' </summary>
        Friend Function PostSave(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing, Optional isTabSuccess As Boolean = False, Optional isAll As Boolean = False) As Structures.ICustomMethodResult
            Dim cfg = _cfg.Fields

            ' A failed recalculation returns an error before any message is shown.
            Dim dispatchOrderCalcTotalsResult = DataLayer.DispatchOrder_CalcTotals.Execute(cfg.DispatchOrderID, False)
            If Not dispatchOrderCalcTotalsResult.Success Then Return New Structures.CustomMethodError(dispatchOrderCalcTotalsResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_DispatchApproval.Details\CustomMethods.vb")

            Dim data As DataTable

            ' The same row set as PreSave: all grid rows for approve-all, otherwise only the
            ' selected rows.
            If isAll Then
                data = cfg.SalesOrderLine_DispatchApprovalGrid.Data
            Else
                data = Helpers.GeneralHelpers.Filter(cfg.SalesOrderLine_DispatchApprovalGrid.Data, Silos.SalesOrderLine_DispatchApprovalList.Fields.ISSELECTED, True)
            End If

            ' The approved count is the number of rows in the grid data, or the selected rows, not
            ' a count returned by the save, less the grid's ErrorCount when the grid reports errors.
            Dim approvedCount = data.Rows.Count
            ' For example, 10 selected rows with an ErrorCount of 2 report "8 Asset(s) have been
            ' approved", followed by a line saying 2 failed.
            If cfg.SalesOrderLine_DispatchApprovalGrid.HasError Then approvedCount -= cfg.SalesOrderLine_DispatchApprovalGrid.ErrorCount
            Dim msg = String.Format("{0} Asset(s) have been approved for dispatch.", approvedCount)

            If cfg.SalesOrderLine_DispatchApprovalGrid.HasError Then msg += $"{vbCrLf}{vbCrLf}{cfg.SalesOrderLine_DispatchApprovalGrid.ErrorCount} Asset(s) failed to be approved for dispatch"

            MessageBoxHelper.ShowOK(msg)

            Return New Structures.CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Runs after the screen reloads. It puts the screen's own client values back into the
        ''' matching filter combo boxes.
        ''' </summary>
        Friend Function PostRefresh() As Structures.ICustomMethodResult
            Dim cfg = _cfg.Fields

            ' The consignment client filter is forced to the screen's consignment client unless
            ' the dispatch is a mixed repatriation stock cage, in which case the user's filter
            ' choice is left alone.
            If Not cfg.IsMixedRepatStockCage Then
                cfg.ConsignmentClientIDFilterComboBox.SelectedValue = cfg.ConsignmentClientID
            End If

            ' On repatriation screens the owner client filter is pinned to the screen's owner
            ' client; otherwise it is left unchanged.
            If cfg.IsRepatriation Then
                cfg.OwnerClientIDFilterComboBox.SelectedValue = cfg.OwnerClientID
            End If

            Return New Structures.CustomMethodSuccess
        End Function

    End Class
End Namespace
