' Performs the editor's save. It counts existing and future prices for the chosen asset type,
' client, from-date and invoice line type, then stores those counts on the fields. It builds a
' confirmation text from them and, only on Yes, runs the increment with the entered amount and
' percent. It returns error, cancel or success results for BusinessLogic.MainSaveButton_Click to
' read.
Namespace ClientPriceItem.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      Me._cfg = config
    End Sub

    Friend Function Main_Save() As Common.Structures.ICustomMethodResult
      With _cfg.Fields
#Region " Check for future dates and count "

        Dim countResults = Helpers.APSV.DataLayer.ClientPriceItem_FuturePriceCount.Get(
          .AssetTypeID,
          .ClientID,
          .FromDateDatePicker.Value,
          .InvoiceLineTypeID
        )

        ' Both checks run before Rows(0) is read, so a failed query or a result that is not a
        ' single row never reaches the field reads.
        If Not countResults.Success Then Return New Common.Structures.CustomMethodError(countResults)
        If Not countResults.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(countResults)

        .FuturePriceWithDifferentFromDateCount = countResults.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientPriceItem_FuturePriceCount.Fields.FUTUREPRICEWITHDIFFERENTFROMDATECOUNT)
        .FuturePriceWithSameFromDateCount = countResults.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientPriceItem_FuturePriceCount.Fields.FUTUREPRICEWITHSAMEFROMDATECOUNT)
        .NoFuturePriceCount = countResults.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientPriceItem_FuturePriceCount.Fields.NOFUTUREPRICECOUNT)
        .CurrentPriceCount = countResults.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientPriceItem_FuturePriceCount.Fields.PRICECOUNT)

        Dim deleteConfirmationString As String = ""
        If .FuturePriceWithDifferentFromDateCount > 0 Then deleteConfirmationString &= String.Format("{0} of {1} selected Client Price(s) have a price in the future for a different date and will be overwritten.{2}", .FuturePriceWithDifferentFromDateCount, .CurrentPriceCount, vbCrLf)
        If .FuturePriceWithSameFromDateCount > 0 Then deleteConfirmationString &= String.Format("{0} of {1} selected Client Price(s) already have a price for the same date.{2}", .FuturePriceWithSameFromDateCount, .CurrentPriceCount, vbCrLf)
        ' Example: different 2, same 1, none 3, current 6, from-date equal to SysDate gives the
        ' first two lines only. The third line is skipped because the date is the system date.
        If .NoFuturePriceCount > 0 AndAlso .FromDateDatePicker.Value <> Helpers.APSV.SysDate Then deleteConfirmationString &= String.Format("{0} of {1} selected Client Price(s) do not have a future price.{2}", .NoFuturePriceCount, .CurrentPriceCount, vbCrLf)

        ' The total is the sum of the three category counts, not CurrentPriceCount; with the
        ' counts above it asks about 6 prices.
        deleteConfirmationString &= String.Format("{0}Are you sure you want to update prices for {1} Client Price(s)?",
                  vbCrLf,
                  .FuturePriceWithSameFromDateCount + .FuturePriceWithDifferentFromDateCount + .NoFuturePriceCount
                )

        ' Answering No returns a cancel result, so no price is changed.
        If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(deleteConfirmationString) = Windows.Forms.DialogResult.No Then Return New Common.Structures.CustomMethodCancel

#End Region

        ' Both the amount and the percent are passed exactly as entered, and the third argument is
        ' always Nothing.
        Dim incrementClientPriceProcResults = Helpers.APSV.DataLayer.ClientPriceItem_Increment.Execute(
          .AssetTypeID,
          .ClientID,
          Nothing,
          .FromDateDatePicker.Value,
          .IncrementAmountTextBox.Value,
          .IncrementPercentTextBox.Value,
          .InvoiceLineTypeID
        )

        If Not incrementClientPriceProcResults.Success Then Return New Common.Structures.CustomMethodError(incrementClientPriceProcResults)

        ' The procedure's ReturnValue is shown as the number of prices updated.
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} Client Price(s) have been updated", incrementClientPriceProcResults.ReturnValue))
      End With

      Return New Common.Structures.CustomMethodSuccess

    End Function

  End Class

End Namespace
