' Handles the export button on the stock location movement list. It passes every current filter
' value to the CSV report helper and turns the job result into an error, validation or success
' outcome for the screen. The filter controls are read from the configuration supplied at
' construction.
Imports RalnoRo.WinForms

Namespace StockLocationMovement.List

    Public Class CustomMethods
        Inherits Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function ExportStockLocationMovementReportButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' The arguments are positional, so their order must match the helper's parameter
                ' list; the trailing True is always passed as a fixed flag.
                Dim JobResult = Common.Helpers.CSVReportHelper.ExportStockLocationMovement_List(.MovementTypeIDFilterComboBox.SelectedValue, .ItemStockLocationTypeIDFilterComboBox.SelectedValue, .FromLocationIDFilterComboBox.SelectedValue, .FromStockLocationStockLocationIDFilterComboBox.SelectedValue, .FromHandlingUnitStockLocationNameFilterTextBox.Value, .ToLocationIDFilterComboBox.SelectedValue, .ToStockLocationStockLocationIDFilterComboBox.SelectedValue, .ToHandlingUnitStockLocationNameFilterTextBox.Value, .ItemStockLocationNameFilterTextBox.Value, .PickListRefFilterTextBox.Value, .StocktakeRefFilterTextBox.Value, .DispatchOrderNoFilterTextBox.Value, .ConsignmentClientIDFilterComboBox.SelectedValue, .StockCageOwnerClientIDFilterComboBox.SelectedValue, .IsInternalFilterCheckBox.IsChecked, .AddedByUIDFilterComboBox.SelectedValue, .AddedFromDateFilterDatePicker.Value, .AddedToDateFilterDatePicker.Value, True)

                ' A critical error takes precedence; otherwise Nothing in Information is treated
                ' as an empty report and shown as a validation message rather than an error.
                If JobResult.IsCriticalError Then
                    Return New Common.Structures.CustomMethodError(JobResult)

                ElseIf JobResult.Information Is Nothing Then
                    Return New Common.Structures.CustomMethodValidation("There is no data for this report")

                Else
                    Return New Common.Structures.CustomMethodSuccess()

                End If
            End With

        End Function

    End Class

End Namespace
