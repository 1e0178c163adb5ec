' Handles a stock cage list screen: two buttons start or end storage for all assets in one stock
' cage, and a grid row button prints a label for that row's stock location. Both storage handlers
' run only when the filters are narrowed to a location and a stock cage name. They read the asset
' count from the first grid row, ask the user to confirm, and call the data layer. They then
' refresh the screen through the shared configuration and report how many assets were affected.
' Every outcome is returned as a result object: validation, cancel, error or success.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI
Namespace StockLocation_StockCage.List
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		''' <summary>
		''' Shared by all handlers to reach the filter controls, the grid and Refresh.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' The filter name text box and location must both be set, and every other filter must be
		''' empty. The two check boxes count as empty when unchecked or unset, because
		''' GetValueOrDefault turns an unset value into False.
		''' </summary>
		Friend Function AssetStorage_AddButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				'Check if single location is selected in filter
				If .StockLocationNameFilterTextBox.Value IsNot Nothing AndAlso
					.LocationIDFilterComboBox.SelectedValue IsNot Nothing AndAlso
					.StockLocationStockLocationIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.AssetTypeIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageAssetModelIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageAssetStatusIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageServiceContractIDFilterComboBox.SelectedValue Is Nothing AndAlso
					DirectCast(.AddedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value Is Nothing AndAlso
					Not .IsInternalFilterCheckBox.IsChecked.GetValueOrDefault() AndAlso
					Not .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault() Then
					' An empty grid, or a first-row count of 0, stops here. A null count compares
					' as Nothing, so it does not trigger this message and the flow goes on to the
					' confirmation.
					Dim rslt As GALROREN.Common.DAL.Framework.ProcResult
					'Check if location is empty location
					If .Grid.Data.Rows.Count = 0 OrElse .Grid.Data.Rows(0).Field(Of Integer?)(StockLocation_StockCageList.Fields.ASSETCOUNT) = 0 Then
						Return New CustomMethodValidation($"{ .StockLocationNameFilterTextBox.Value} does not contain any Assets")
					End If
					'Ask user if they want to proceed
					If MessageBoxHelper.ShowYesNo($"This action will start Storage for all Assets in Stock Cage '{ .StockLocationNameFilterTextBox.Value}'{vbCrLf}{vbCrLf}Are you sure you want to continue?", False) <> DialogResult.Yes Then
						Return New CustomMethodCancel()
					End If
					'Call stored procedure
					rslt = APSV.DataLayer.AssetStorage_Add.Execute(Nothing, CType(Nothing, Integer?), CStr(.StockLocationNameFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue)
					' The call receives the stock cage name and the location ID; its first two
					' arguments are passed as Nothing. A failed result is wrapped unchanged in the
					' error result.
					If Not rslt.Success Then
						Return New CustomMethodError(rslt)
					Else
						' Refresh runs before the message, so the "out of" figure comes from the
						' refreshed grid's first row. For example, ReturnValue 3 with a refreshed
						' count of 5 shows "Started Storage for 3 out of 5 Asset(s)".
						_cfg.Refresh()
						MessageBoxHelper.ShowOK($"Started Storage for {rslt.ReturnValue} out of { .Grid.Data.Rows(0).Field(Of Integer?)(StockLocation_StockCageList.Fields.ASSETCOUNT)} Asset(s)", False)
					End If

					Return New CustomMethodSuccess()
				End If
			End With
			' Reached when any filter rule above fails.
			Return New CustomMethodValidation("Please filter by 'Location' and 'Stock Cage Ref' only to start Stock Cage Storage")

		End Function

		''' <summary>
		''' Mirrors the start handler with the same filter, count and confirmation checks, but calls
		''' the end procedure instead.
		''' </summary>
		Friend Function AssetStorage_EndButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				'Check if single location is selected in filter
				If .StockLocationNameFilterTextBox.Value IsNot Nothing AndAlso
					.LocationIDFilterComboBox.SelectedValue IsNot Nothing AndAlso
					.StockLocationStockLocationIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.AssetTypeIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageAssetModelIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageAssetStatusIDFilterComboBox.SelectedValue Is Nothing AndAlso
					.StockCageServiceContractIDFilterComboBox.SelectedValue Is Nothing AndAlso
					DirectCast(.AddedDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value Is Nothing AndAlso
					Not .IsInternalFilterCheckBox.IsChecked.GetValueOrDefault() AndAlso
					Not .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault() Then
					Dim rslt As GALROREN.Common.DAL.Framework.ProcResult
					'Check if location is empty location
					If .Grid.Data.Rows.Count = 0 OrElse .Grid.Data.Rows(0).Field(Of Integer?)(StockLocation_StockCageList.Fields.ASSETCOUNT) = 0 Then
						Return New CustomMethodValidation($"{ .StockLocationNameFilterTextBox.Value} does not contain any Assets")
					End If
					'Ask user if they want to proceed
					If MessageBoxHelper.ShowYesNo($"This action will end Storage for all Assets in Stock Cage '{ .StockLocationNameFilterTextBox.Value}'{vbCrLf}{vbCrLf}Are you sure you want to continue?", False) <> DialogResult.Yes Then
						Return New CustomMethodCancel()
					End If
					'Call stored procedure
					rslt = APSV.DataLayer.AssetStorage_End.Execute(Nothing, CType(Nothing, Integer?), CStr(.StockLocationNameFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue)
					If Not rslt.Success Then
						Return New CustomMethodError(rslt)
					Else
						' As in the start handler, the reported total is read after the refresh.
						_cfg.Refresh()
						MessageBoxHelper.ShowOK($"Ended Storage for {rslt.ReturnValue} out of { .Grid.Data.Rows(0).Field(Of Integer?)(StockLocation_StockCageList.Fields.ASSETCOUNT)} Asset(s)", False)
					End If

					Return New CustomMethodSuccess()
				End If
			End With
			Return New CustomMethodValidation("Please filter by 'Location' and 'Stock Cage Ref' only to end Stock Cage Storage")

		End Function

		''' <summary>
		''' Casts the clicked row's StockLocationID cell to a nullable integer and prints a report
		''' for it. The report's second argument and the print options are Nothing.
		''' </summary>
		Friend Function Grid_PrintLabelButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
			With _cfg.Fields

				' Print label
				PrintHelper.PrintReport(
					New Report(
						DirectCast(row.Value(Fields.Grid_Columns.StockLocationID), Integer?),
						Nothing
					),
					Nothing
				)

				Return New CustomMethodSuccess()
			End With
		End Function

	End Class
End Namespace
