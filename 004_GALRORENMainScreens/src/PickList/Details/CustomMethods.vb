Namespace PickList.Details
	''' <summary>
	''' Screen-specific handlers of the transfer list details screen, written from its caller
	''' (BusinessLogic.PrintLabelButton_Click) after Stocktake.Details and StockLocation_StockCage.Details.
	''' </summary>
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			Me._cfg = config
		End Sub

		''' <summary>
		''' Prints the label of the transfer list shown on the screen.
		''' </summary>
		Friend Function PrintLabelButton_Click(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
			RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.PickListLabel.Custom.Report(_cfg.Fields.PickListID), Nothing)
			Return New GALROREN.Common.Structures.CustomMethodSuccess
		End Function
	End Class
End Namespace
