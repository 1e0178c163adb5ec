' Completes the dispatch orders of the current dispatch load, reading the load ID from the shared
' configuration's Fields and calling data-layer operations through APSV. Single orders are
' completed directly. Repeat orders are offered for completion only once all their assets are
' dispatched, and are completed only if the user answers Yes. A failed read or completion returns
' an error result at once, and orders completed before the failure stay completed.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace DispatchLoad.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function CompleteDispatchOrders(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            With _cfg.Fields

                Dim getResult = APSV.DataLayer.DispatchOrder_ByDispatchLoadID.Get(.DispatchLoadID)
                If Not getResult.Success Then Return New Structures.CustomMethodError(getResult)
                ' A load with no orders is reported as an empty-data error result rather than as
                ' success.
                If getResult.IsEmpty Then Return New Structures.CustomMethodEmptyDataError(getResult)

                For Each row As DataRow In getResult.Data.Rows

                    If row.Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_ByDispatchLoadID.Fields.ISSINGLE) Then

                        Dim commitResult = APSV.DataLayer.DispatchOrder_Complete.Execute(row.Field(Of Int32)(Common.DAL.Silos.DispatchOrder_ByDispatchLoadID.Fields.DISPATCHORDERID), False)
                        If Not commitResult.Success Then Return New Structures.CustomMethodError(commitResult)

                    Else

                        ' Repeat orders that still have assets to dispatch are left unchanged,
                        ' with no prompt.
                        If row.Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_ByDispatchLoadID.Fields.ISALLASSETSDISPATCHED) Then
                            Dim message =
                                $"All Assets on this Repeat Dispatch Order have been dispatched:{vbCrLf}* {row.Field(Of String)(Common.DAL.Silos.DispatchOrder_ByDispatchLoadID.Fields.DISPATCHORDERFULLNAME)}{vbCrLf}{vbCrLf}" &
                                "Would you like to mark this order as 'Complete'?"
                            ' Answering No skips this order and moves on to the next row.
                            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message, False) = Windows.Forms.DialogResult.Yes Then
                                Dim commitResult = APSV.DataLayer.DispatchOrder_Complete.Execute(row.Field(Of Int32)(Common.DAL.Silos.DispatchOrder_ByDispatchLoadID.Fields.DISPATCHORDERID), False)
                                If Not commitResult.Success Then Return New Structures.CustomMethodError(commitResult)
                            End If
                        End If

                    End If

                Next

            End With

            Return New Structures.CustomMethodSuccess()

        End Function

    End Class
End Namespace
