' Order-level actions for the sales order details screen, each run from a button or grid row and
' each ending with a Boolean or an ICustomMethodResult. Most actions ask the user to confirm, then
' call data-layer procedures in a fixed order against the order ID held in _cfg.Fields, or against
' IDs read from a grid row. Each failure is shown to the user, and non-validation failures are
' also logged. Every Boolean action calls _cfg.Refresh on each exit after the confirmation prompt,
' so the screen shows what the database now holds even after a partial failure. Sending a summary
' emails it first and marks the order as sent only after that succeeds.
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports System.IO

Namespace SalesOrder.Details
Partial Public Class BusinessLogic


#Region "--- Internal Methods ---"

#Region "--- Sales Order ---"

  ''' <summary>
  ''' Unconfirms the order in three steps: delivery reversal, unconfirmation, then totals. It
  ''' returns True only when every step succeeds. If the reversal fails it stops at once, but later
  ''' failures still let the remaining steps run.
  ''' </summary>
  Friend Function SalesOrder_Unconfirm() As Boolean

    With Me._cfg.Fields

      Dim message As String = "Are you sure you want to Unconfirm this Consignment Order?"
      ' Only an explicit No cancels the action; any other dialog result goes on.
      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
        Return False
      End If

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult

      Dim success As Boolean = True

      ' delivery reversal needs to happen before unconfirmation

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Delivery.Execute(.SalesOrderID, Nothing, Nothing, Nothing, True)

      ' A failed reversal leaves the order untouched, so the method refreshes and returns before
      ' the unconfirm step runs.
      If Not ret.Success Then

        success = False

        ' Only non-validation failures are written to the screen error log; the user message is
        ' shown in both cases.
        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' unconfirm order

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID, True)

      ' A failed unconfirm does not return early, so totals are still recalculated and the screen
      ' refreshed; the False result is kept in success.
      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      ' calculate totals

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      ' Refresh runs whatever the earlier steps did, so the fields reflect any steps that did
      ' succeed.
      Me._cfg.Refresh()

      Return success

    End With

  End Function

  ''' <summary>
  ''' Reverses the delivery and recalculates totals without unconfirming. Unlike
  ''' SalesOrder_Unconfirm, a failed reversal does not stop the totals step.
  ''' </summary>
  Friend Function SalesOrder_UndoDelivery() As Boolean

    With Me._cfg.Fields

      Dim message As String = "Are you sure you want to un-receive this Consignment Order?"
      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
        Return False
      End If

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult

      Dim success As Boolean = True

      ' delivery reversal

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Delivery.Execute(.SalesOrderID, Nothing, Nothing, Nothing, True)

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      ' calculate totals

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      Me._cfg.Refresh()

      Return success

    End With

  End Function

  ''' <summary>
  ''' Clears every transfer line of the current order with one procedure call, after the user
  ''' confirms.
  ''' </summary>
  Friend Function SalesOrderTansferLine_Delete() As Boolean

    With Me._cfg.Fields

      Dim message As String = "Are you sure you want to clear all Transfer Assets from this Consignment Order?"
      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
        Return False
      End If

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult

      Dim success As Boolean = True

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_Delete.Execute(.SalesOrderID)

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      Me._cfg.Refresh()

      Return success

    End With

  End Function

  ''' <summary>
  ''' Runs the service contract update over the order's transfer lines, with no confirmation prompt.
  ''' On success it reports how many lines changed.
  ''' </summary>
  Friend Function SalesOrderTransferLine_ServiceContractID() As Boolean

    With Me._cfg.Fields

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult

      Dim success As Boolean = True

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_ServiceContractID.Execute(.SalesOrderID)

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      Me._cfg.Refresh()

      If success Then

        ' ReturnValue holds the number of lines the procedure updated. For example, 3 with a line
        ' count of 5 shows "3 of 5 Transfer Asset(s) have been updated".
        MessageBoxHelper.ShowOK(String.Format("{0} of {1} Transfer Asset(s) have been updated", ret.ReturnValue, .SalesOrderTransferLineCount))

      End If

      Return success

    End With

  End Function

  ''' <summary>
  ''' Sends the disposal summary email, then records on the order that it was sent. The recipient
  ''' check comes before the prompt, so the user is never asked to confirm a send that cannot
  ''' happen.
  ''' </summary>
  Friend Function SendDisposalServiceSummary() As Boolean

    With Me._cfg.Fields

      ' Comparing with Not True (False) stops the action when the order has no consignment summary
      ' recipient.
      If (.HasConsignmentSummaryRecipient = Not True) Then

        MessageBoxHelper.ShowOK("At least one 'Consignment Summary Report Recipient' Contact is required for the Consignment Client")

        Return False

      End If

      Dim message As String = "Are you sure you want to send the Disposal Service Summary?"
      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
        Return False
      End If

      Dim ret As GALROREN.Common.Structures.ICustomMethodResult

      Dim success As Boolean = True

      ' send email 
      ret = Me._cfg.CustomMethods.SendEmail_DisposalServiceSummary(Nothing, Nothing)

      ' If the email fails, the sent flag is never written, so the order is not marked as sent for
      ' an email that did not go out.
      If Not ret.Success Then

        success = False

        If ret.HasMessage Then MessageBoxHelper.ShowOK(ret.UserMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' flag report as sent

      Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_DisposalReportSent.Execute(.SalesOrderID)

      ' The email has already gone out at this point; a failure here only leaves the sent flag
      ' unset.
      If Not procResult.Success Then

        success = False

        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      Me._cfg.Refresh()

      ' Both failure paths above return early, so reaching this line means the email and the flag
      ' both succeeded.
      If success Then

        MessageBoxHelper.ShowOK("The Disposal Service Summary has been sent successfully")

      End If

      Return success

    End With

  End Function

  ''' <summary>
  ''' Same sequence as SendDisposalServiceSummary: recipient check, prompt, email, then the
  ''' repatriation sent flag.
  ''' </summary>
  Friend Function SendRepatriationServiceSummary() As Boolean

    With Me._cfg.Fields

      If (.HasConsignmentSummaryRecipient = Not True) Then

        MessageBoxHelper.ShowOK("At least one 'Consignment Summary Report Recipient' Contact is required for the Consignment Client")

        Return False

      End If

      Dim message As String = "Are you sure you want to send the Repatriation Service Summary?"

      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then

        Return False

      End If

      Dim ret As GALROREN.Common.Structures.ICustomMethodResult

      Dim success As Boolean = True

      ' send email 
      ret = Me._cfg.CustomMethods.SendEmail_RepatriationServiceSummary(Nothing, Nothing)

      If Not ret.Success Then

        success = False

        If ret.HasMessage Then MessageBoxHelper.ShowOK(ret.UserMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' flag report as sent

      Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_RepatriationReportSent.Execute(.SalesOrderID)

      If Not procResult.Success Then

        success = False

        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      Me._cfg.Refresh()

      If success Then

        MessageBoxHelper.ShowOK("The Repatriation Service Summary has been sent successfully")

      End If

      Return success

    End With

  End Function

  ''' <summary>
  ''' Same sequence for the triage summary addressed to the consignment client, using the
  ''' consignment recipient check and the triage consignment sent flag.
  ''' </summary>
  Friend Function SendTriageConsignmentServiceSummary() As Boolean

    With Me._cfg.Fields

      If (.HasConsignmentSummaryRecipient = Not True) Then

        MessageBoxHelper.ShowOK("At least one 'Consignment Summary Report Recipient' Contact is required for the Consignment Client")

        Return False

      End If

      Dim message As String = "Are you sure you want to send the Triage Service Summary - Consignment Client?"

      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then

        Return False

      End If

      Dim ret As GALROREN.Common.Structures.ICustomMethodResult

      Dim success As Boolean = True

      ' send email 
      ret = Me._cfg.CustomMethods.SendEmail_TriageConsignmentServiceSummary(Nothing, Nothing)

      If Not ret.Success Then

        success = False

        If ret.HasMessage Then MessageBoxHelper.ShowOK(ret.UserMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' flag report as sent

      Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_TriageConsignmentReportSent.Execute(.SalesOrderID)

      If Not procResult.Success Then

        success = False

        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      Me._cfg.Refresh()

      If success Then

        MessageBoxHelper.ShowOK("The Triage Service Summary - Consignment Client has been sent successfully")

      End If

      Return success

    End With

  End Function

  ''' <summary>
  ''' Triage summary for the originator client. It checks HasOriginatorSummaryRecipient instead of
  ''' the consignment flag and writes the triage originator sent flag.
  ''' </summary>
  Friend Function SendTriageOriginatorServiceSummary() As Boolean

    With Me._cfg.Fields

      If (.HasOriginatorSummaryRecipient = Not True) Then

        MessageBoxHelper.ShowOK("At least one 'Consignment Summary Report Recipient' Contact is required for the Originator Client")

        Return False

      End If

      Dim message As String = "Are you sure you want to send the Triage Service Summary - Originator?"

      If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then

        Return False

      End If

      Dim ret As GALROREN.Common.Structures.ICustomMethodResult

      Dim success As Boolean = True

      ' send email 
      ret = Me._cfg.CustomMethods.SendEmail_TriageOriginatorServiceSummary(Nothing, Nothing)

      If Not ret.Success Then

        success = False

        If ret.HasMessage Then MessageBoxHelper.ShowOK(ret.UserMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' flag report as sent

      Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_TriageOriginatorReportSent.Execute(.SalesOrderID)

      If Not procResult.Success Then

        success = False

        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      Me._cfg.Refresh()

      If success Then

        MessageBoxHelper.ShowOK("The Triage Service Summary - Originator has been sent successfully")

      End If

      Return success

    End With

  End Function

  ''' <summary>
  ''' Checks in one delivery pallet from the grid row, recalculates totals for the row's order, then
  ''' checks in the assets. The order ID comes from the row, not from _cfg.Fields.
  ''' </summary>
  Friend Function StockLocation_DeliveryPalletCheckIn(row As GridRow) As Boolean

    With Me._cfg.Fields

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult
      Dim ret2 As ICustomMethodResult

      Dim success As Boolean = True

      ' check-in pallet

      ret = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Execute(False, row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID))

      ' If the pallet check-in fails, neither totals nor assets are processed.
      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' re-calculate totals

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.SalesOrderID))

      ' A totals failure does not block the asset check-in below; it only makes the method return
      ' False.
      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      ' checkin assets

      ret2 = Me._cfg.CustomMethods.SalesOrder_CheckIn(Nothing, row)

      ' Custom method results carry their own user message, which is shown only when present; they
      ' are not logged here.
      If Not ret2.Success Then

        success = False

        If ret2.HasMessage Then MessageBoxHelper.ShowOK(ret2.UserMessage)

      End If

      Me._cfg.Refresh()

      Return success

    End With

  End Function

  ''' <summary>
  ''' Undoes the pallet check-in by calling the check-in procedure with True, then recalculates the
  ''' row order's totals. It does not reverse the asset check-in.
  ''' </summary>
  Friend Function StockLocation_UndoDeliveryPalletCheckIn(row As GridRow) As Boolean

    With Me._cfg.Fields

      Dim ret As GALROREN.Common.DAL.Framework.ProcResult

      Dim success As Boolean = True

      ret = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Execute(True, row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID))

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

        Me._cfg.Refresh()

        Return False

      End If

      ' re-calculate totals

      ret = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.SalesOrderID))

      If Not ret.Success Then

        success = False

        If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)

        MessageBoxHelper.ShowOK(ret.UserErrorMessage)

      End If

      Me._cfg.Refresh()

      Return success

    End With

  End Function

  ''' <summary>
  ''' Downloads the file behind a file grid row into the user's Downloads folder and opens that
  ''' folder. Failures are returned as results rather than shown here.
  ''' </summary>
  Public Function SalesOrderFileGrid_DownloadFileButton_Action(row As GridRow) As ICustomMethodResult

    With Me._cfg.Fields

      ' FileRefID is nullable, so a row without a stored file reference is caught before any
      ' lookup.
      Dim _fileRefID As Integer? = row.Value(Fields.SalesOrderFileGrid_Columns.FileRefID)
      ' Built from the user profile path with a trailing backslash, giving for example
      ' C:\Users\name\Downloads\ for the download target.
      Dim destinationFolder As String = $"{System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile)}\Downloads\"

      If Not _fileRefID.HasValue Then

        Return New GALROREN.Common.Structures.CustomMethodValidation($"{"An error occurred while"} downloading the file:{vbCrLf}{vbCrLf}* This file has no FileRefID")

      End If

      ' Looks up the stored file record; a failed lookup and a result that is not exactly one row
      ' each return their own error type.
      Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.FileRef.Get(_fileRefID)

      If Not cacheItem.Success Then Return New GALROREN.Common.Structures.CustomMethodError(cacheItem)

      If Not GeneralHelpers.IsSingleRow(cacheItem.Data) Then Return New GALROREN.Common.Structures.CustomMethodSingleRowDataError(cacheItem)

      ' download the file

      Dim blobHelper As Common.Helpers.BlobStorageHelper = New BlobStorageHelper(5, Nothing)
      ' Storage name, file name and extension all come from the single file record row, so that
      ' row must exist before this point.
      Dim result As Common.Structures.JobHelperResult = blobHelper.DownloadFile(cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME), cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILENAME), cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION), destinationFolder, Nothing)

      ' Only a critical error aborts; any other outcome still opens the folder and returns
      ' success.
      If result.IsCriticalError Then Return New GALROREN.Common.Structures.CustomMethodError(result)

      ' open the folder 

      MainFormHelpers.ViewFolder(destinationFolder)

      Return New GALROREN.Common.Structures.CustomMethodSuccess()

    End With

  End Function

#End Region

#End Region

End Class
End Namespace
