' Handles the export buttons on the sales order line processing report details screen. Each
' handler reads the same seven filter values from the configuration's Fields: consignment client,
' the from and to dates, service type, service contract, asset type and asset model. It passes
' them with a True flag to one CSVReportHelper export method and turns the returned
' JobHelperResult into a custom method result. A critical error becomes an error result, a result
' with no Information becomes a no-data validation message, and anything else is a success; no
' state is kept between calls.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports GALROREN.Common

Namespace SalesOrderLine_ProcessingReport.Details
    Public Class CustomMethods
        Inherits WinForms.Base.CustomMethods

        ''' <summary>
        ''' Shared source of the filter controls read by every handler; the Friend constructor
        ''' assigns it once.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Exports the processing summary. Both date pickers' values are unwrapped with .Value, so
        ''' they must hold dates when the button is clicked, while the five combo boxes pass
        ''' SelectedValue as it stands.
        ''' </summary>
        Friend Function ExportSalesOrderLine_ProcessingButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_ProcessingSummary(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                ' The critical error test runs first, so a failed export with no Information is
                ' reported as an error rather than as an empty report.
                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    ' Information being Nothing is the only sign of an empty report here; any
                    ' non-Nothing Information leads to success.
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same flow as the summary export, calling the checked-in breakdown export; sender and e
        ''' are not read.
        ''' </summary>
        Friend Function ExportSalesOrderLine_CheckedInBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_CheckedInBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                ' For example, IsCriticalError False with Information Nothing returns the no-data
                ' message, while IsCriticalError True returns CustomMethodError whatever
                ' Information holds.
                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same filters and result mapping, calling the stock cage re-sort breakdown export.
        ''' </summary>
        Friend Function ExportSalesOrderLine_StockCageReSortBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_StockCageReSortBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same filters and result mapping, calling the processing breakdown export rather than the
        ''' summary one.
        ''' </summary>
        Friend Function ExportSalesOrderLine_ProcessingBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_ProcessingBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same filters and result mapping, calling the foreign asset decision breakdown export.
        ''' </summary>
        Friend Function ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_ForeignAssetDecisionBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same filters and result mapping, calling the destruction breakdown export.
        ''' </summary>
        Friend Function ExportSalesOrderLine_DestructionBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_DestructionBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Same filters and result mapping, calling the check-in photo breakdown export; like the
        ''' other handlers, it needs both date pickers set.
        ''' </summary>
        Friend Function ExportSalesOrderLine_CheckInPhotoBreakdownButton_Click(sender As Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim result As Structures.JobHelperResult = Helpers.CSVReportHelper.ExportSalesOrderLine_CheckInPhotoBreakdown(.ConsignmentClientIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value.Value, .DateToFilterDatePicker.Value.Value, .ServiceTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

                If result.IsCriticalError = True Then
                    Return New Structures.CustomMethodError(result)
                ElseIf result.Information Is Nothing Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            ' Reached only when the export reported no critical error and returned non-Nothing
            ' Information.
            Return New Structures.CustomMethodSuccess

        End Function
    End Class
End Namespace
