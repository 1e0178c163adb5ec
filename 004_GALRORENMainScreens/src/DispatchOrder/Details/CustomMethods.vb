' Event handlers for a dispatch order details screen, each returning a success, cancel or error
' result for the base framework to act on. They read and write screen state through the shared
' configuration's Fields. The pre-save handler asks for confirmation before switching to specified
' serial numbers. One add-file-reference handler captures a photo and stores its path, and the
' other links the dialog's file reference to the order. The two print handlers build dispatch
' pallet stock location labels from the grid.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.FileRef

Namespace DispatchOrder.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
        ' The save is cancelled only when the box is now checked, was not checked before, the
        ' asset type grid has data, and the user answers No.
        With _cfg.Fields

            ' if Is Specified Serial has just been set to true and asset types exist,
            ' show a warning message.
            If .IsSpecifiedSerialNoCheckBox.IsChecked AndAlso Not .PrevIsSpecifiedSerialNo AndAlso
                GALROREN.Common.Helpers.GeneralHelpers.IsNotEmpty(.DispatchOrderAssetTypeGrid.Data) Then
                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to change this Dispatch Order to use Specified Serial Numbers? All Asset Type / Model(s) will be removed.", False) = DialogResult.No Then
                    Return New CustomMethodCancel()
                End If
            End If
        End With
        Return New CustomMethodSuccess()
    End Function

    Friend Function ADDFILEREFBUTTON_PRENAV(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' Cancellation is checked before success, so a cancelled capture returns a cancel
            ' rather than an error.
            Dim result = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)
            If result.IsCancelled Then Return New CustomMethodCancel
            If Not result.Success Then Return New CustomMethodError(result.ErrorMessage)
            .SourceFilePath = result.FilePath
            Return New CustomMethodSuccess
        End With
    End Function

    Friend Function ADDFILEREFBUTTON_POSTNAV(sender As Object, e As EventArgs, dialogFields As Screens.FileRef.Editor.Fields) As ICustomMethodResult

        With _cfg.Fields
            Dim res As DAL.Framework.ProcResult = (APSV.DataLayer.DispatchOrderFile.Save(Nothing, .DispatchOrderID, dialogFields.FileRefID))
            ' A failed save returns its result before the refresh, so the screen is refreshed only
            ' after a successful link.
            If Not res.Success Then Return New CustomMethodError(res)
            _cfg.Refresh()
            Return New CustomMethodSuccess
        End With

    End Function

    Friend Function StockLocation_DispatchPallet_PrintAllLabelsButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            Dim labels As New List(Of RalnoRo.Reporting.Interfaces.IReport)
            ' Adds one label per grid row, so an empty grid passes an empty list; the ID is read
            ' as nullable, so a row without an ID still gets a label.
            For Each row As DataRow In .StockLocation_DispatchPalletGrid.Data.Rows
                labels.Add(New Common.Reports.StockLocationLabel_DispatchPallet.Custom.Report(row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID), Nothing))
            Next

            RalnoRo.WinForms.PrintHelper.PrintReportList(labels)

            Return New CustomMethodSuccess
        End With
    End Function

    Friend Function StockLocation_DispatchPalletGrid_PrintLabelButton_Click(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
        With _cfg.Fields
            ' Prints only the clicked row's label, keyed by its stock location ID.
            RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_DispatchPallet.Custom.Report(row(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID), Nothing))

            Return New CustomMethodSuccess
        End With
    End Function
End Class
End Namespace
