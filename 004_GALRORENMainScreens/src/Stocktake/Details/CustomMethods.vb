' Prints a stock location label for the clicked stock cage grid row, then reports success to the
' caller.
Imports RalnoRo.Reporting.Interfaces

Namespace Stocktake.Details
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			Me._cfg = config
		End Sub

		Friend Function StocktakeStockLocation_StockCageGrid_PrintLabelButton_Click(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As GALROREN.Common.Structures.ICustomMethodResult
			With Me._cfg.Fields

				' The label report is built from the row's TempStockCageStockLocationID column
				' value.
				RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom.Report(row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.TempStockCageStockLocationID), Nothing), Nothing)

			End With

			' Success is returned only if PrintReport returns without throwing.
			Return New GALROREN.Common.Structures.CustomMethodSuccess
		End Function
	End Class
End Namespace
