' Sends one email covering the whole repatriation list, with that list attached as a CSV file, and
' then marks each listed sales order line as emailed. Execute fetches the list, exports it, and
' calls SendEmail with the exported file's path. SendEmail gathers the recipients and the body
' text and sends the message. Stamping happens only after the send succeeds. Any failed step ends
' the job as a critical error. Steps that already ran are not undone: a written file, a sent
' email, or lines stamped earlier stay as they are.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Structures


Namespace Global.GALROREN.Common.Jobs
  Public Class RepatAssetAllOwnersEmailer : Inherits BaseJob
    Public Sub New(ByVal jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

      ' This one fetched list is both the CSV data source and the set of lines stamped at the end,
      ' so the attachment and the stamps cover the same rows.
      Dim cacheItem As CacheItem = DataLayer.SalesOrderLine_RepatAllOwnerEmailList.Get()
      If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)

      'create the csv file
      Dim exportFileName As String = $"Asset Repatriation (Industry List) - {APSV.SysDate:dd MMMM yyyy}.csv"
      Dim exportModel As New CSVExportModel
      With exportModel
        .OutputFilename = exportFileName
        .DataSource = cacheItem.Data

        ' Each entry pairs a caption with a list field, and the order of the entries is the order
        ' of the columns in the file. There are 13 columns, and only Date Received is given a
        ' format, Constants.Format.Date. The suggested-owner job uses the same captions in the
        ' same order.
        .Columns = New List(Of CSVColumn)({
            New CSVColumn With {
                .Caption = "Serial No",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.ASSETSERIALNO
            },
            New CSVColumn With {
                .Caption = "Asset Type",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.ASSETTYPENAME
                },
            New CSVColumn With {
                .Caption = "Manufacturer",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.MANUFACTURERNAME
            },
            New CSVColumn With {
                .Caption = "Model",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.ASSETMODELNAME
            },
            New CSVColumn With {
                .Caption = "Year",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.MANUFACTUREYEAR
                },
            New CSVColumn With {
                .Caption = "Badge",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.BADGECLIENTNAME
                },
            New CSVColumn With {
                .Caption = "Label",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.LABELCLIENTNAME
                },
            New CSVColumn With {
                .Caption = "GUID",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.MANUFACTURERSERIALNO
                },
            New CSVColumn With {
                .Caption = "Module Serial No",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.MODULESERIALNO
                },
            New CSVColumn With {
                .Caption = "Date Received",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.COMPOSITEDELIVERYDATE,
                  .Format = Constants.Format.Date
                },
            New CSVColumn With {
                .Caption = "CO Number",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.SALESORDERNO
                },
            New CSVColumn With {
                .Caption = "Consignment Client",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.CONSIGNMENTCLIENTNAME
                },
            New CSVColumn With {
                .Caption = "Originator",
                .FieldName = SalesOrderLine_RepatAllOwnerEmailList.Fields.ORIGINATORCLIENTNAME
                }
          }
      )
      End With
      ' ExportCSVFile reports failure as False and leaves the reason in ErrorMessage. After a
      ' successful export, FileFullName supplies the attachment path handed to SendEmail.
      Dim csvFileExportHelper As New CSVExportHelper(exportModel)
      If Not csvFileExportHelper.ExportCSVFile Then Return JobCriticalErrorResult($"{"An error occurred while"} creating the CSV file:{vbNewLine}{vbNewLine}{csvFileExportHelper.ErrorMessage}")

      'send the email
      Dim jobHelperResult As JobHelperResult = SendEmail(csvFileExportHelper.FileFullName)

      ' A send failure returns here before any line is stamped, so lines are marked as emailed
      ' only after the message has gone out.
      If jobHelperResult.IsCriticalError Then Return JobCriticalErrorResult(jobHelperResult)

      'cycle through records and stamp
      For Each dataRow As DataRow In cacheItem.Data.Rows
        ' Each row's sales order line ID is stamped one call at a time. If one call fails, the job
        ' stops: earlier rows stay stamped, later rows stay unstamped, and the email has already
        ' been sent.
        Dim procResult As ProcResult = DataLayer.SalesOrderLine_RepatAllOwnerEmailSent.Execute(dataRow.Field(Of Integer)(SalesOrderLine_RepatAllOwnerEmailList.Fields.SALESORDERLINEID))
        If Not procResult.Success Then Return JobCriticalErrorResult(procResult)
      Next

      Return JobCompletionResult

    End Function

    ''' <summary>
    ''' Builds and sends the single all-owners email with the CSV attached. Every failure comes back
    ''' as a JobHelperResult built from an error message rather than as a job result, and Execute
    ''' converts it into a critical error.
    ''' </summary>
    Private Function SendEmail(ByVal attachmentFilePath As String) As JobHelperResult

      'get the recipients
      Dim cacheItem As CacheItem = DataLayer.RepatAssetAllOwner_RecipientList.Get
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage)
      End If

      'get the email text
      Dim configCacheItem As CacheItem = DataLayer.Config.Get
      If Not configCacheItem.Success Then
        Return New JobHelperResult(configCacheItem.ExtendedErrorMessage)
      End If
      ' The body is read from row 0 below, so a config result that is not a single row is rejected
      ' before any email is built.
      If Not configCacheItem.IsSingleRow Then
        Return New JobHelperResult(configCacheItem.SingleRowDataErrorMessage)
      End If

      Dim emailHelper As EmailHelper
      Dim jobHelperResult As JobHelperResult

      ' The subject repeats the export file name without the extension. The body is the config's
      ' REPATRIATION_UNKNOWNOWNERNOTIFICATIONEMAILTEXT value. The sending server is the
      ' RepatAssetEmail entry, which the suggested-owner job also uses.
      emailHelper = New EmailHelper(DAL.Constants.Enums.RemoteServer.RepatAssetEmail) With {
        .Subject = $"Asset Repatriation (Industry List) - {APSV.SysDate:dd MMMM yyyy}",
        .Body = configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPATRIATION_UNKNOWNOWNERNOTIFICATIONEMAILTEXT)
      }

      emailHelper.AddAttachment(attachmentFilePath)

      ' Each recipient row supplies an address, a display name, and CC and BCC flag columns. A
      ' critical error here returns before Send is called, so nothing goes out.
      jobHelperResult = emailHelper.AddRecipientData(cacheItem, RepatAssetAllOwner_RecipientList.Fields.EMAILADDRESS, RepatAssetAllOwner_RecipientList.Fields.DISPLAYNAME, RepatAssetAllOwner_RecipientList.Fields.ISCC, RepatAssetAllOwner_RecipientList.Fields.ISBCC)
      If jobHelperResult.IsCriticalError Then Return jobHelperResult

      Return emailHelper.Send()

    End Function
  End Class

End Namespace
