' Sends each consignment client a CSV of its pending foreign assets and then marks the exported
' sales order lines as emailed. A job parameter can narrow the run to one client. Execute loads a
' per-client summary, fetches each client's detail rows and exports them to a CSV file. It then
' calls SendEmail, which gathers the client's recipients and the body text from Config and sends
' the file as an attachment. Failures while loading data, writing the CSV or marking lines stop
' the whole job. A failed email is only logged, and that client's lines are left unmarked.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Jobs
  Public Class ForeignAssetConsignmentClientEmailer
    Inherits BaseJob

#Region " Constructors "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob "

    Public Overrides Function Execute() As JobExecutionResult

      ' The parameter is looked up by the summary list's client-ID field name and passed unchanged
      ' as the summary filter.
      Dim consignmentClientFilter As Integer? = Me.GetParameter(Of Integer?)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTID)
      Dim consignmentClientSummaryCache As CacheItem = DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.Get(consignmentClientFilter, True, True)
      ' If the summary cannot be loaded, the job stops before any client is emailed.
      If Not consignmentClientSummaryCache.Success Then
        Return Me.JobCriticalErrorResult(consignmentClientSummaryCache)
      End If

      ' Clients are handled in the order the summary returns them. A critical failure part-way
      ' through leaves earlier clients already emailed and marked.
      For Each consignmentClientSummaryDataRow As DataRow In consignmentClientSummaryCache.Data.Rows
        Me.AddInfo(String.Format("Emailing {0} ...", consignmentClientSummaryDataRow.Field(Of String)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTNAME)), False, False)

        Dim consignmentClientID As Integer = consignmentClientSummaryDataRow.Field(Of Integer)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTID)
        Dim consignmentClientName As String = consignmentClientSummaryDataRow.Field(Of String)(Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTNAME)

        ' The detail rows are fetched separately for each client, keyed by the ID taken from the
        ' summary row.
        Dim foreignAssetCache As CacheItem = DataLayer.SalesOrderLine_ForeignAssetPendingList.Get(ConsignmentClientID:=consignmentClientID)
        If Not foreignAssetCache.Success Then
          Return Me.JobCriticalErrorResult(foreignAssetCache)
        End If
        ' A client with no detail rows is skipped completely: no CSV is written, no email is sent
        ' and nothing is marked.
        If Not foreignAssetCache.IsEmpty Then
          ' The client name is inserted as is, and the date is written with a two-digit day, full
          ' month name and four-digit year, so the file is unique per client per day.
          Dim consignmentClientDetailCSVFilename As String = String.Format("Foreign Assets (Pending) - {0} - {1:dd MMMM yyyy}.csv", consignmentClientName, SysDate)
          ' The column list fixes both the header captions and the column order. The exporter
          ' reads foreignAssetCache.Data, the same table looped over later when marking lines, so
          ' the lines marked are exactly the lines that went out in the file.
          Dim consignmentClientDetailCSVHelper As New CSVExportHelper(
            New CSVExportModel() With {
            .OutputFilename = consignmentClientDetailCSVFilename,
            .DataSource = foreignAssetCache.Data,
            .Columns = New List(Of CSVColumn) From {
              New CSVColumn() With {.Caption = "Serial No", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.ASSETSERIALNO},
              New CSVColumn() With {.Caption = "Asset Type", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.ASSETTYPENAME},
              New CSVColumn() With {.Caption = "Manufacturer", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTURERNAME},
              New CSVColumn() With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.ASSETMODELNAME},
              New CSVColumn() With {.Caption = "Year", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTUREYEAR},
              New CSVColumn() With {.Caption = "Badge", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.BADGECLIENTNAME},
              New CSVColumn() With {.Caption = "Label", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.LABELCLIENTNAME},
              New CSVColumn() With {.Caption = "GUID", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTURERSERIALNO},
              New CSVColumn() With {.Caption = "Module Serial No", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.MODULESERIALNO},
              New CSVColumn() With {.Caption = "Date Received", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.COMPOSITEDELIVERYDATE, .Format = Constants.Format.Date},
              New CSVColumn() With {.Caption = "CO Number", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.SALESORDERNO},
              New CSVColumn() With {.Caption = "Consignment Client", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.CONSIGNMENTCLIENTNAME},
              New CSVColumn() With {.Caption = "Originator", .FieldName = Silos.SalesOrderLine_ForeignAssetPendingList.Fields.ORIGINATORCLIENTNAME}
            }})

          ' A CSV failure ends the whole job, not just this client, and includes the exporter's
          ' own message after two line breaks.
          If Not consignmentClientDetailCSVHelper.ExportCSVFile() Then
            Return Me.JobCriticalErrorResult(String.Format("{0} creating the CSV file:{1}{1}{2}", "An error occurred while", vbNewLine, consignmentClientDetailCSVHelper.ErrorMessage))
          End If

          ' The exported file's full path becomes the attachment.
          Dim sendEmailResult As JobHelperResult = SendEmail(consignmentClientID, consignmentClientName, consignmentClientDetailCSVHelper.FileFullName)

          ' Email failure is recorded as an error but does not stop the loop, and the loop moves
          ' on to the next client.
          If sendEmailResult.IsCriticalError Then
            Me.AddError(sendEmailResult.CriticalErrorMessage)
          Else
            For Each foreignAssetRow As DataRow In foreignAssetCache.Data.Rows
              ' Each line is marked one at a time by SALESORDERLINEID. If marking fails, the job
              ' returns at once, so earlier lines stay marked and later ones do not, even though
              ' the email already went out.
              Dim emailSentResult As ProcResult = DataLayer.SalesOrderLine_ForeignAssetConsignmentClientEmailSent.Execute(foreignAssetRow.Field(Of Integer)(Silos.SalesOrderLine_ForeignAssetPendingList.Fields.SALESORDERLINEID))
              If Not emailSentResult.Success Then
                Return Me.JobCriticalErrorResult(emailSentResult)
              End If
            Next
          End If
        End If
      Next

      Return Me.JobCompletionResult

    End Function

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Gets the recipients first, then Config, then builds and sends the message. Each lookup
    ''' failure comes back as a critical JobHelperResult instead of an exception, so Execute handles
    ''' every failure the same way.
    ''' </summary>
    Private Function SendEmail(ByVal consignmentClientID As Integer, ByVal consignmentClientName As String, ByVal attachmentFilePath As String) As JobHelperResult
      Dim recipientsCacheItem As CacheItem = DataLayer.ForeignAsset_ConsignmentRecipientList.Get(consignmentClientID)
      If Not recipientsCacheItem.Success Then
        Return New JobHelperResult(recipientsCacheItem.ExtendedErrorMessage)
      End If

      Dim configCache As CacheItem = DataLayer.Config.Get()
      If Not configCache.Success Then
        Return New JobHelperResult(configCache.ExtendedErrorMessage)
      End If

      ' Config must hold exactly one row because the body text is read from Rows(0) below.
      If Not configCache.IsSingleRow Then
        Return New JobHelperResult(configCache.SingleRowDataErrorMessage)
      End If

      ' The subject matches the CSV file name without the extension, and the body text comes from
      ' the consignment-client field in Config.
      Dim email As New EmailHelper(DAL.Constants.Enums.RemoteServer.ForeignAssetEmail) With {
        .Subject = String.Format("Foreign Assets (Pending) - {0} - {1:dd MMMM yyyy}", consignmentClientName, SysDate),
        .Body = configCache.Data.Rows(0).Field(Of String)(Silos.Config.Fields.FOREIGNASSET_CONSIGNMENTCLIENTEMAILTEXT)}
      email.AddAttachment(attachmentFilePath)

      ' The recipient table's address, display-name, CC and BCC columns are named for the helper.
      ' A critical error from this step stops the send.
      Dim recipientResult As JobHelperResult = email.AddRecipientData(recipientsCacheItem, Silos.ForeignAsset_ConsignmentRecipientList.Fields.EMAILADDRESS, Silos.ForeignAsset_ConsignmentRecipientList.Fields.DISPLAYNAME, Silos.ForeignAsset_ConsignmentRecipientList.Fields.ISCC, Silos.ForeignAsset_ConsignmentRecipientList.Fields.ISBCC)
      If recipientResult.IsCriticalError Then
        Return recipientResult
      End If

      ' The send result is returned unchanged, so Execute treats a Send failure like any lookup
      ' failure.
      Return email.Send()
    End Function

#End Region

  End Class
End Namespace
