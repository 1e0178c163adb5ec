' Handles the export button on a list screen. It reads each filter control from the
' configuration's fields and passes them in order to a CSV report helper. It then turns the
' helper's result into an error, a validation message or a success for the base screen framework.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetServiceItem_CodeAndFailure.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The configuration is kept from construction, because the click handler reads every filter
    ''' value through its Fields.
    ''' </summary>
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub
    Friend Function ExportAssetServiceItem_CodeAndFailureButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' The arguments are positional, so their order must match the helper's parameter list.
            Dim result As JobHelperResult = CSVReportHelper.ExportAssetServiceItem_CodeAndFailure(
                .ProcessedFromDateFilterDatePicker.Value,
                .ProcessedToDateFilterDatePicker.Value,
                .AssetModelIDFilterComboBox.SelectedValue,
                CStr(.AssetSerialNoFilterTextBox.Value),
                .AssetTypeIDFilterComboBox.SelectedValue,
                .ConsignmentClientIDFilterComboBox.SelectedValue,
                .IsInStockFilterCheckBox.IsChecked.Value,
                .ServiceContractIDFilterComboBox.SelectedValue,
                .ServiceItemTypeIDFilterComboBox.SelectedValue,
                .FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue,
                .FailureCategoryIDFilterComboBox.SelectedValue,
                .IsLastFilterCheckBox.IsChecked.Value,
                .RepairSuccessYNAnswerIDFilterComboBox.SelectedValue,
                True)
            ' A critical error is checked before the empty case, so a failed export is never
            ' reported as a report with no data.
            If result.IsCriticalError Then
                Return New CustomMethodError(result)
            End If
            If result.Information Is Nothing Then
                Return New CustomMethodValidation("There is no data for this report")
            End If
        End With
        Return New CustomMethodSuccess()
    End Function
End Class
End Namespace
