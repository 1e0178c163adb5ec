' Runs after a sales order is picked in a selector dialog: it links that order to this screen's
' load, recalculates the order's totals and refreshes the screen, stopping at the first failed
' step.
Imports System.ComponentModel
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLoad.Details
Public Class CustomMethods
	Inherits RalnoRo.WinForms.Base.CustomMethods

	Private ReadOnly _cfg As Configuration

	Friend Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region "Custom Methods"
	Friend Function SALESORDER_ADDSALESORDERBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As Screens.SalesOrder.Selector.Fields) As GALROREN.Common.Structures.ICustomMethodResult
		Dim f = _cfg.Fields

		' With no order selected, returns a cancel result and writes nothing.
		If Not dialogFields.SalesOrderID.HasValue Then
			Return New Structures.CustomMethodCancel()
		End If

		Dim result = APSV.DataLayer.SalesOrder_SalesOrderLoadID.Save(dialogFields.SalesOrderID, f.SalesOrderLoadID)
		If Not result.Success Then
			Return New Structures.CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLoad.Details\CustomMethods.vb", "SALESORDER_ADDSALESORDERBUTTON_PostNav")
		End If

		' Totals are recalculated only after the link saves, so a failure here leaves the link
		' already saved.
		result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(dialogFields.SalesOrderID)
		If Not result.Success Then
			Return New Structures.CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLoad.Details\CustomMethods.vb", "SALESORDER_ADDSALESORDERBUTTON_PostNav")
		End If

		' Refresh is reached only when both data calls succeed.
		_cfg.Refresh()
		Return New Structures.CustomMethodSuccess()
	End Function

#End Region

End Class
End Namespace
