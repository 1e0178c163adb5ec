' Supplies the screen-specific steps the import screen runs before navigating: showing an invalid
' row's error, committing the import and cancelling it. Commit and cancel both delete the sales
' order's import rows and close the screen, and return a result whose success lets the caller go
' on to navigate.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderTransferLineImport.Details

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Variables "

		Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

		Friend Sub New(config As Configuration)

			_cfg = config

		End Sub

#End Region

		''' <summary>
		''' Shows the row's ErrorMessage column value and always reports success.
		''' </summary>
		Friend Function SalesOrderTransferLine_InvalidImportGrid_EditSalesOrderTransferLineImportButton_Click(sender As Object, row As Grids.GridRow) As ICustomMethodResult

			With _cfg.Fields

				MessageBoxHelper.ShowOK(CStr(row.Value(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.ErrorMessage)), True)

				Return New CustomMethodSuccess

			End With

		End Function

		Friend Function CommitImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				' The rows are committed to the order first, and the import rows are deleted only
				' after a successful commit, so a failed commit leaves the import in place. The
				' screen closes only when both steps succeed.
				Dim pResult As ProcResult = APSV.DataLayer.SalesOrderTransferLine_Commit.Execute(.SalesOrderID)
				If Not pResult.Success Then
					Return New CustomMethodError($"An error occurred while transferring Asset(s) to the Order:{vbCrLf}{vbCrLf}" & pResult.ErrorMessage)
				End If

				pResult = APSV.DataLayer.SalesOrderTransferLineImport_Delete.Execute(.SalesOrderID)
				If Not pResult.Success Then
					Return New CustomMethodError(pResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderTransferLineImport.Details\CustomMethods.vb", "CommitImportButton_PreNav")
				End If

				MainForm.CloseScreen(_cfg)

			End With

			Return New CustomMethodSuccess

		End Function

		Friend Function CancelImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				' Any answer but Yes returns a cancel result before any data is deleted.
				If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
					Return New CustomMethodCancel
				End If

				Dim pResult As ProcResult = APSV.DataLayer.SalesOrderTransferLineImport_Delete.Execute(.SalesOrderID)
				If Not pResult.Success Then
					Return New CustomMethodError(pResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderTransferLineImport.Details\CustomMethods.vb", "CancelImportButton_PreNav")
				End If

				MainForm.CloseScreen(_cfg)

			End With

			Return New CustomMethodSuccess
		End Function

	End Class

End Namespace
