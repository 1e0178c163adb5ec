' Handles button clicks on a grid of delivery pallet stock locations; each handler takes the
' clicked grid row and returns a custom-method result. Both read row values through column keys
' from the configuration held in _cfg. One handler prints a label report for the row's stock
' location. The other loads the row's sales order and, once all its delivery pallets are checked
' in, offers to complete the order's check in and then recalculate its totals, returning an error
' result at the first failed data call.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Reports

Namespace StockLocation_DeliveryPallet.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Supplies the grid column keys that both handlers use to read values from the clicked
        ''' row.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Grid_PrintLabelButton_Click(sender As Object, row As GridRow) As Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' The label report is built from the row's StockLocationID, and Nothing is passed
                ' as the second print argument.
                RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_DeliveryPallet.Custom.Report(row.Value(.Grid_Columns.StockLocationID)), Nothing)
                Return New Common.Structures.CustomMethodSuccess
            End With
        End Function

        Friend Function SalesOrder_CheckIn(sender As Object, row As GridRow) As Common.Structures.ICustomMethodResult
            With _cfg.Fields

                ' Read as a nullable integer and passed unchanged to the sales order data calls
                ' below.
                Dim _salesOrderID As Integer? = row.Value(.Grid_Columns.SalesOrderID)

                Dim _result = Common.Helpers.APSV.DataLayer.SalesOrder.Get(_salesOrderID, Nothing)
                If Not _result.Success Then Return New Common.Structures.CustomMethodError(_result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_DeliveryPallet.List\CustomMethods.vb", "SalesOrder_CheckIn")
                ' The Rows(0) reads below depend on this check that exactly one sales order row
                ' came back.
                If Not _result.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(_result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_DeliveryPallet.List\CustomMethods.vb", "SalesOrder_CheckIn")
                Dim _hasNoMissingSalesOrderLine = _result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASNOMISSINGSALESORDERLINE)
                Dim _hasNoForeignAssetSalesOrderOrderLine = _result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASNOFOREIGNASSETSALESORDERLINE)
                ' If some delivery pallets are not yet checked in, no prompt is shown and success
                ' is returned.
                If _result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.HASALLDELIVERYPALLETCHECKEDIN) Then
                    If _hasNoMissingSalesOrderLine AndAlso _hasNoForeignAssetSalesOrderOrderLine Then
                        If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Do you also want to Complete Check In for this Consignment Order?", False) = DialogResult.Yes Then
                        ' Check in runs only after a Yes answer, and totals are recalculated only
                        ' if check in succeeded; a No answer changes nothing.
                        Dim _checkInResult = Common.Helpers.APSV.DataLayer.SalesOrder_CheckIn.Execute(_salesOrderID, False)
                        If Not _checkInResult.Success Then Return New Common.Structures.CustomMethodError(_checkInResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_DeliveryPallet.List\CustomMethods.vb", "SalesOrder_CheckIn")
                        _checkInResult = Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(_salesOrderID, Nothing, Nothing, Nothing, False, Nothing)
                        If Not _checkInResult.Success Then Return New Common.Structures.CustomMethodError(_checkInResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_DeliveryPallet.List\CustomMethods.vb", "SalesOrder_CheckIn")
                        End If
                    Else
                        ' This branch runs only when an asset flag is false.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("There are missing or foreign Assets on the Consignment Order. Please ask an office administrator to complete check in", False)
                    End If
                End If
                ' Also reached after a declined prompt or after the asset warning.
                Return New Common.Structures.CustomMethodSuccess
            End With
        End Function

    End Class
End Namespace
