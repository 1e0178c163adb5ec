' Turns a click on the asset list's export button into a CSV report request and passes the outcome
' back to the base WinForms custom-method framework. The constructor stores the screen
' configuration, and the click handler later reads every filter control from its Fields to build
' one report call. The helper's result is then mapped to one of three result objects: an error, a
' validation message or success.
Imports GALROREN.Common.Structures

Namespace Asset.List
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Screen configuration set once in the constructor; the handler dereferences it on every
    ''' click, so it must not be Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Has an event-handler signature but returns an ICustomMethodResult instead of showing
    ''' anything itself, so the caller decides how to present the outcome.
    ''' </summary>
    Friend Function ExportAssetsReportButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
      With _cfg.Fields
        ' Filter values are passed by position, so their order must match the helper's parameter
        ' list; the two date pickers are cast to the library DateTimePicker type to read their
        ' Value.
        Dim l_Result As JobHelperResult = GALROREN.Common.Helpers.CSVReportHelper.ExportAsset_List(
                                      .AssetSerialNoFilterTextBox.Value,
                                      .LocationIDFilterComboBox.SelectedValue,
                                      .InStockStockLocationStockLocationIDFilterComboBox.SelectedValue,
                                      .InStockHandlingUnitStockLocationNameFilterTextBox.Value,
                                      .InStockStockLocationNameFilterTextBox.Value,
                                      .InStockStockLocationNoFilterTextBox.Value,
                                      .AssetTypeIDFilterComboBox.SelectedValue,
                                      .AssetModelIDFilterComboBox.SelectedValue,
                                      .ModelGroupIDFilterComboBox.SelectedValue,
                                      .ManufacturerIDFilterComboBox.SelectedValue,
                                      .BadgeClientIDFilterComboBox.SelectedValue,
                                      .LabelClientIDFilterComboBox.SelectedValue,
                                      .ManufactureYearFilterComboBox.SelectedValue,
                                      .CompositeOwnerClientIDFilterComboBox.SelectedValue,
                                      .FilterAssetStatusIDFilterComboBox.SelectedValue,
                                      .FilterAssetMatchTypeIDFilterComboBox.SelectedValue,
                                      .ConsignmentClientIDFilterComboBox.SelectedValue,
                                      .ServiceContractIDFilterComboBox.SelectedValue,
                                      .ReturnReasonIDFilterComboBox.SelectedValue,
                                      .WorkflowTypeIDFilterComboBox.SelectedValue,
                                      .SalesOrderID,
                                      .CriticalFailureCategoryIDFilterComboBox.SelectedValue,
                                      CType(.DeliveryFromDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
                                      CType(.DeliveryToDateFilterDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
                                      .IsInStorageFilterCheckBox.IsChecked.Value,
                                      .IsNotInStorageFilterCheckBox.IsChecked.Value,
                                      .HasNoManufactureYearFilterCheckBox.IsChecked.Value,
                                      .FilterServiceTypeIDFilterComboBox.SelectedValue,
                                      True
                                    )

        ' Critical errors are checked first, so a failed export is never reported as an empty
        ' report.
        If l_Result.IsCriticalError Then
          Return New CustomMethodError(l_Result)
        Else
          ' A non-critical result whose Information is Nothing counts as an empty report and
          ' becomes a validation message rather than an error.
          If l_Result.Information Is Nothing Then
            Return New CustomMethodValidation("There is no data for this report")
          End If
        End If

        ' Reached only when the result is not critical and carries Information.
        Return New CustomMethodSuccess()

      End With

    End Function

  End Class
End Namespace
