' Handles the movement list screen's export button by passing the current filter control values to
' a CSV report job and turning the job result into a custom-method outcome.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Movement.List

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Custom Methods"

        ''' <summary>
        ''' Reads every filter as it stands at click time. Combo selections and date values are
        ''' passed unconverted, while text boxes go through CStr.
        ''' </summary>
        Friend Function ExportMovementReportButton_Click(sender As System.Object, e As System.EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields
                Dim Result As JobHelperResult = CSVReportHelper.ExportMovement_List(.FromLocationIDFilterComboBox.SelectedValue, .MovementTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .CompositeOwnerClientIDFilterComboBox.SelectedValue, .DispatchOrderIDFilterComboBox.SelectedValue, .ChargeableDispatchOrderIDFilterComboBox.SelectedValue, CStr(.FilterFromStockLocationNameFilterTextBox.Value), CStr(.FilterToStockLocationNameFilterTextBox.Value), .AddedFromDateFilterDatePicker.Value, .AddedToDateFilterDatePicker.Value, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .ModelGroupIDFilterComboBox.SelectedValue, .ManufacturerIDFilterComboBox.SelectedValue, .ReturnReasonIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, CStr(.AssetSerialNoFilterTextBox.Value), .AddedByUIDFilterComboBox.SelectedValue, True)

                ' The critical-error check comes first, so a failed job is reported as an error
                ' rather than as an empty report.
                If Result.IsCriticalError Then Return New CustomMethodError(Result)
                ' A job that ran but returned no Information produces a validation message instead
                ' of a success.
                If Result.Information Is Nothing Then Return New CustomMethodValidation("There is no data for this report")

            End With

            Return New CustomMethodSuccess

        End Function

#End Region

    End Class

End Namespace
