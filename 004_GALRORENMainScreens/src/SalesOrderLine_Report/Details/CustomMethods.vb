' Handles the two export buttons of the SalesOrderLine_Report details screen by passing the
' current filter values to CSVReportHelper. Each handler turns the helper's JobHelperResult into a
' custom-method result that the base framework consumes. The two handlers send the same arguments
' and differ only in the helper export they call.
Namespace SalesOrderLine_Report.Details

    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Supplies the filter controls whose values are read when a button is clicked.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ' Buttons

        Friend Function ExportSalesOrderLine_AssetSummaryButton_Click(ByVal sender As Object, ByVal e As EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                ' Filter combo values and date-picker values are read at click time, so the export
                ' reflects whatever the user has set on screen.
                Dim result As Common.Structures.JobHelperResult = Common.Helpers.CSVReportHelper.ExportSalesOrderLine_AssetSummary(.ConsignmentClientIDFilterComboBox.SelectedValue, .FilterSalesOrderID, .FilterServiceTypeIDFilterComboBox.SelectedValue, .FilterServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .CheckedInDateFromFilterDatePicker.Value, .CheckedInDateToFilterDatePicker.Value, .ActualDeliveryDateFromFilterDatePicker.Value, .ActualDeliveryDateToFilterDatePicker.Value, False, True)
                ' Critical errors are checked first, so a failed job without Information is
                ' reported as an error and not as an empty report.
                If result.IsCriticalError Then
                    Return New Common.Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    ' A Nothing Information on a job that did not fail becomes a validation
                    ' message rather than an error.
                    Return New Common.Structures.CustomMethodValidation("There is no data for this report")
                Else
                    Return New Common.Structures.CustomMethodSuccess()
                End If

            End With

        End Function

        ''' <summary>
        ''' Mirrors the asset summary handler, with the same filter arguments and the same order of
        ''' result checks, but calls the breakdown export.
        ''' </summary>
        Friend Function ExportSalesOrderLine_AssetBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Common.Structures.JobHelperResult = Common.Helpers.CSVReportHelper.ExportSalesOrderLine_AssetBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .FilterSalesOrderID, .FilterServiceTypeIDFilterComboBox.SelectedValue, .FilterServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .CheckedInDateFromFilterDatePicker.Value, .CheckedInDateToFilterDatePicker.Value, .ActualDeliveryDateFromFilterDatePicker.Value, .ActualDeliveryDateToFilterDatePicker.Value, False, True)
                If result.IsCriticalError Then
                    Return New Common.Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Common.Structures.CustomMethodValidation("There is no data for this report")
                Else
                    Return New Common.Structures.CustomMethodSuccess()
                End If

            End With

        End Function

    End Class

End Namespace
