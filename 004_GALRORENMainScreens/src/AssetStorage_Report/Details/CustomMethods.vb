' Handles two export buttons. Each handler reads the date range and three filter selections from
' the configuration fields, passes them to a CSVReportHelper export and turns the returned
' JobHelperResult into a custom method result. The two handlers differ only in which export they
' call, so a change to the filters has to be made in both.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetStorage_Report.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Properties"
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Methods"
    Friend Function ExportAssetStorageButton_Click(sender As Object, e As System.EventArgs) As ICustomMethodResult
        Dim result As ICustomMethodResult
        With _cfg.Fields

            ' The pickers are cast to the RalnoRo DateTimePicker to read Value; any other control
            ' type in these fields throws InvalidCastException here.
            Dim jhResult As JobHelperResult = CSVReportHelper.ExportAssetStorage(CType(.FromDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, CType(.ToDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, .ConsignmentClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

            ' Critical errors are checked before Information, so a failing job reports the error
            ' even if it also returned information. Only a non-critical result whose Information
            ' is Nothing becomes the "no data" validation; every other result counts as success.
            If jhResult.IsCriticalError Then
                result = New CustomMethodError(jhResult)
            ElseIf jhResult.Information Is Nothing Then
                result = New CustomMethodValidation("There is no data for this report")
            Else
                result = New CustomMethodSuccess
            End If
        End With
        Return result
    End Function

    Friend Function ExportAssetStorage_SummaryButton_Click(sender As Object, e As System.EventArgs) As ICustomMethodResult
        Dim result As ICustomMethodResult
        With _cfg.Fields

            ' Uses the same filter fields and the same result mapping as
            ' ExportAssetStorageButton_Click; only the export that is called differs.
            Dim jhResult As JobHelperResult = CSVReportHelper.ExportAssetStorage_Summary(CType(.FromDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, CType(.ToDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, .ConsignmentClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, True)

            If jhResult.IsCriticalError Then
                result = New CustomMethodError(jhResult)
            ElseIf jhResult.Information Is Nothing Then
                result = New CustomMethodValidation("There is no data for this report")
            Else
                result = New CustomMethodSuccess
            End If
        End With
        Return result
    End Function
#End Region

End Class
End Namespace
