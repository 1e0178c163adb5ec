' Handles custom button actions on the dispatch-pallet stock location details screen, with both
' handlers reading from the Configuration passed to the constructor. One prints a label for the
' current stock location; the other runs before completing a layer and may cancel that navigation.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Interfaces.BLL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Reports.StockLocationLabel_DispatchPallet.Custom
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utilities

Namespace StockLocation_DispatchPallet.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PrintLabelButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            ' The report is keyed only by the stock location ID from the configured fields.
            Dim report = New Report(_cfg.Fields.StockLocationID, Nothing)
            RalnoRo.WinForms.PrintHelper.PrintReport(report, Nothing)

            Return New CustomMethodSuccess

        End Function

        Friend Function StockLocation_DispatchLayerGrid_StockLocation_CompleteStockLayerButton_PreNav(sender As Object, row As GridRow) As ICustomMethodResult

            Dim f = _cfg.Fields

            ' A selected layer that already holds assets completes without any prompt.
            If row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.AssetCount) > 0 Then
                Return New CustomMethodSuccess
            End If

            ' Does the currently selected layer have Assets?
            Dim layerLevel As Integer = CType(row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationNo), Integer)
            Dim layerHasAssets As Boolean = False
            For Each r As DataRow In f.StockLocation_DispatchLayerGrid.Data.Rows
                ' The flag is set if any row above the selected level holds assets, e.g. layer 2
                ' empty and layer 3 with 4 assets sets it.
                If r.Field(Of Integer)(StockLocation_DispatchLayerList.Fields.STOCKLOCATIONNO) > layerLevel AndAlso r.Field(Of Integer)(StockLocation_DispatchLayerList.Fields.ASSETCOUNT) > 0 Then
                    layerHasAssets = True
                End If
            Next

            ' Any answer other than Yes returns a cancel result, which stops the completion.
            If layerHasAssets AndAlso Not MessageBoxHelper.ShowYesNo("Are you sure you want to complete this Layer? It is does not contain any Assets", False) = Windows.Forms.DialogResult.Yes Then
                ' return status
                Return New CustomMethodCancel
            End If

            ' An empty layer with no assets on higher layers completes silently.
            Return New CustomMethodSuccess

        End Function

    End Class

End Namespace
