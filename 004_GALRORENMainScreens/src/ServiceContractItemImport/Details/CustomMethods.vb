' Holds the screen-specific steps that BusinessLogic calls before navigating. Each step asks for
' confirmation, runs stored procedures through the data layer, and returns a success, cancel or
' error result that the caller turns into a message or navigation. Committing and cancelling both
' close this screen themselves once their procedures succeed.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Reports.ServiceContractItem_InvaldImport
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace ServiceContractItemImport.Details
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods
		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' In add mode the commit button gets the quarantine caption; in remove mode its default
		''' caption is restored. The invalid tab is preselected when invalid rows exist, so they are
		''' reviewed first.
		''' </summary>
		Friend Function PostInitialise() As ICustomMethodResult
			Dim Fields As Fields = _cfg.Fields
			If Not Fields.HasServiceContractItemImport_Remove Then : Fields.CommitImportButton.Caption = "Add these Assets to Quarantine"
			Else
				Fields.CommitImportButton.ResetCaption()
			End If

			If Fields.HasInvalidImport Then
				' default to Invalid tab if we have one
				_cfg.Fields.Tabs.SelectTab("ServiceContractItem_InvalidImport")
			End If

			Return New CustomMethodSuccess
		End Function

		Friend Function ServiceContractItem_InvalidImportGrid_EditServiceContractItemImportButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
			Dim Fields As Fields = _cfg.Fields

			' The button only displays the stored error message from the row's ErrorMessage
			' column.
			MessageBoxHelper.ShowOK(row(Fields.ServiceContractItem_InvalidImportGrid_Columns.ErrorMessage), True)

			Return New CustomMethodSuccess
		End Function


		Friend Function CommitImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
			Dim Fields As Fields = _cfg.Fields

			' Any answer other than Yes returns a cancel result before anything is written.
			If MessageBoxHelper.ShowYesNo($"Are you sure you want to {If(Fields.HasServiceContractItemImport_Remove, "remove", "add") } these Assets { If(Fields.HasServiceContractItemImport_Remove, "from", "to") } {Fields.ServiceContractFullName}?") <> DialogResult.Yes Then
				Return New CustomMethodCancel
			End If

			' The remove flag decides whether the staged assets are removed from or added to the
			' contract. The commit must succeed before the staged import is deleted; if the commit
			' fails, the delete never runs and the import stays in place.
			Dim procResult As ProcResult = APSV.DataLayer.ServiceContractItem_Commit.Execute(Fields.HasServiceContractItemImport_Remove, Fields.ServiceContractID)

			If Not procResult.Success Then
				' an error occured while commiting the import
				Return New CustomMethodError($"{"An error occurred while"} { If(Fields.HasServiceContractItemImport_Remove, "removing", "adding") } these Assets to {Fields.ServiceContractFullName}:{vbNewLine}{vbNewLine}{procResult.ErrorMessage}")
			End If

			procResult = APSV.DataLayer.ServiceContractItemImport_Delete.Execute(Fields.ServiceContractID)

			' A failed delete or recalculation returns the procedure's error after the commit
			' procedure has already succeeded, and the screen stays open.
			If Not procResult.Success Then Return New CustomMethodError(procResult)

			'recalc the client SORLs
			procResult = APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(Fields.ClientID)

			If Not procResult.Success Then Return New CustomMethodError(procResult)

			' close screen on success
			MainForm.CloseScreen(_cfg)

			Return New CustomMethodSuccess
		End Function

		Friend Function CancelImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
			Dim Fields As Fields = _cfg.Fields

			' Anything but Yes cancels. Otherwise the staged import for the contract is deleted
			' and the screen closes; a failed delete returns the error and leaves the screen open.
			If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?") <> DialogResult.Yes Then
				Return New CustomMethodCancel
			End If
			Dim procResult = APSV.DataLayer.ServiceContractItemImport_Delete.Execute(Fields.ServiceContractID)

			If Not procResult.Success Then Return New CustomMethodError(procResult)

			'close this screen now 
			MainForm.CloseScreen(_cfg)

			Return New CustomMethodSuccess


		End Function




	End Class


End Namespace
