' Provides the refresh and grid-save hooks for assigning one service contract to sales order
' lines. After a refresh the contract combo box is cleared; before saving, the user confirms how
' many rows are selected, and Grid_GridSave saves a row using the combo box's current value.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_OriginalServiceContract.Details

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostRefresh() As ICustomMethodResult

			' The selection is cleared before RefreshControls so the redrawn controls show no
			' contract chosen.
			_cfg.Fields.OriginalServiceContractIDComboBox.SelectedValue = Nothing
			_cfg.DataBinder.RefreshControls()

			Return New CustomMethodSuccess
		End Function

		Friend Function Grid_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				' Only rows whose IsSelected column is True are counted, and this count appears in
				' the prompt.
				Dim rowCount As Integer? = GALROREN.Common.Helpers.GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True).Rows.Count

				' A Nothing SelectedText shows as "BLANK"; answering No cancels the save.
				If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to assign the Service Contract '{If(.OriginalServiceContractIDComboBox.SelectedText, "BLANK")}' to {rowCount} Asset(s)?", False) = DialogResult.No Then
					Return New CustomMethodCancel
				End If

			End With

			Return New CustomMethodSuccess
		End Function

		Friend Function Grid_GridSave(row As Data.DataRow) As ProcResult
			' Only the selected contract value and the row's SALESORDERLINEID are passed; every
			' other argument is Nothing.
			Return GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractID.Execute(Nothing, Nothing, Nothing, Nothing, Nothing, _cfg.Fields.OriginalServiceContractIDComboBox.SelectedValue, Nothing, row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.SALESORDERLINEID))
		End Function

	End Class

End Namespace
