' Three button handlers turn the screen's current filter selections into CSV report exports and
' hand the outcome back to the framework as a result object. Each handler reads the same eight
' filters from the configuration's fields and passes them, with a final True argument, to a
' matching CSVReportHelper export call. It then maps the returned JobHelperResult: a critical
' error becomes an error result, a missing Information payload becomes a "no data" validation
' message, and anything else counts as success. The configuration is supplied through the
' constructor.
Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Services
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms

Namespace SalesOrderLine_OperativeSummary.Details

    ''' <summary>
    ''' Holds the screen's export button handlers and keeps no state of its own beyond the
    ''' configuration it is given.
    ''' </summary>
    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Class Member Declarations "
        ''' <summary>
        ''' Is the only source of filter values for all three handlers. It is set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Custom Methods "


        ''' <summary>
        ''' Exports the total-level summary. Both date pickers are unwrapped with .Value.Value and
        ''' no check, so each picker needs a date when this runs. The other six filters are passed
        ''' exactly as their SelectedValue holds them.
        ''' </summary>
        Friend Function ExportSalesOrderLine_OperativeSummaryTotalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields

                'call getdata
                Dim result As JobHelperResult = CSVReportHelper.ExportSalesOrderLine_OperativeSummaryTotal(.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                 .DateFromFilterDatePicker.Value.Value,
                                                                 .DateToFilterDatePicker.Value.Value,
                                                                 .ProcessedByUIDFilterComboBox.SelectedValue,
                                                                 .UserRoleIDFilterComboBox.SelectedValue,
                                                                 .ServiceContractIDFilterComboBox.SelectedValue,
                                                                 .AssetTypeIDFilterComboBox.SelectedValue,
                                                                 .AssetModelIDFilterComboBox.SelectedValue, True)

                ' The critical-error check comes first, so a failed export is reported as an error
                ' even when Information is also empty.
                If (result.IsCriticalError) Then
                    Return New Structures.CustomMethodError(result)
                ElseIf (result.Information Is Nothing) Then
                    ' An export that did not fail critically but returned no Information is shown
                    ' to the user as a validation message rather than an error.
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            ' Reached only when the export neither failed critically nor came back without
            ' Information.
            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Follows the same flow as the total export, but calls the subtotal export with identical
        ''' filter arguments in the same order.
        ''' </summary>
        Friend Function ExportSalesOrderLine_OperativeSummarySubTotalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields

                'call getdata
                Dim result As JobHelperResult = CSVReportHelper.ExportSalesOrderLine_OperativeSummarySubTotal(.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                 .DateFromFilterDatePicker.Value.Value,
                                                                 .DateToFilterDatePicker.Value.Value,
                                                                 .ProcessedByUIDFilterComboBox.SelectedValue,
                                                                 .UserRoleIDFilterComboBox.SelectedValue,
                                                                 .ServiceContractIDFilterComboBox.SelectedValue,
                                                                 .AssetTypeIDFilterComboBox.SelectedValue,
                                                                 .AssetModelIDFilterComboBox.SelectedValue, True)

                If (result.IsCriticalError) Then
                    Return New Structures.CustomMethodError(result)
                ElseIf (result.Information Is Nothing) Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Follows the same flow again for the processing export. A change to the filter list has
        ''' to be made alike in all three handlers.
        ''' </summary>
        Friend Function ExportSalesOrderLine_OperativeProcessingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields

                'call getdata
                Dim result As JobHelperResult = CSVReportHelper.ExportSalesOrderLine_OperativeProcessing(.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                 .DateFromFilterDatePicker.Value.Value,
                                                                 .DateToFilterDatePicker.Value.Value,
                                                                 .ProcessedByUIDFilterComboBox.SelectedValue,
                                                                 .UserRoleIDFilterComboBox.SelectedValue,
                                                                 .ServiceContractIDFilterComboBox.SelectedValue,
                                                                 .AssetTypeIDFilterComboBox.SelectedValue,
                                                                 .AssetModelIDFilterComboBox.SelectedValue, True)

                ' Uses the same ordering as the other handlers: a critical error takes precedence
                ' over missing data.
                If (result.IsCriticalError) Then
                    Return New Structures.CustomMethodError(result)
                ElseIf (result.Information Is Nothing) Then
                    Return New Structures.CustomMethodValidation("There is no data for this report")
                End If
            End With

            Return New Structures.CustomMethodSuccess

        End Function

#End Region

    End Class

End Namespace
