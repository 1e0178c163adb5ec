' Emails each suggested owner a CSV of that owner's repatriation lines and then stamps those lines
' as emailed. Execute reads an optional owner parameter and fetches a summary with one row per
' owner. For each owner it fetches the owner's lines, exports them, and calls SendEmail with the
' owner's ID, name and file path. A failed email is logged and skips that owner only. A failed
' list fetch, export or stamp ends the whole job. Owners handled before that point keep their sent
' emails and stamps.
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
  Public Class RepatAssetSuggestedOwnerEmailer : Inherits BaseJob
    Public Sub New(ByVal jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

      'Optionally filter down to a specific suggested owner...
      Dim parameterCompositeOwnerClientID As Integer? = GetParameter(Of Integer?)(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTID)

      Dim cacheItem As CacheItem = DataLayer.SalesOrderLine_RepatSummaryList.Get(parameterCompositeOwnerClientID, True, True)

      If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)

      ' Owners are handled one at a time, in the summary's row order. Each owner's data is
      ' fetched, exported, emailed and stamped before the next owner starts.
      For Each dr As DataRow In cacheItem.Data.Rows
        AddInfo($"Emailing {dr.Field(Of String)(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTNAME)} ...")

        Dim suggestedOwnerClientID As Integer = dr.Field(Of Integer)(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTID)
        Dim suggestedOwnerClientName As String = dr.Field(Of String)(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTNAME)

        ' Only the owner ID (third argument) and the value 1 (fifth argument) are supplied. Every
        ' other argument is Nothing.
        Dim cacheItem2 As CacheItem = DataLayer.SalesOrderLine_RepatList.Get(
          Nothing,
          Nothing,
          suggestedOwnerClientID,
          Nothing,
          1,
          Nothing,
          Nothing,
          Nothing,
          Nothing,
          Nothing,
          Nothing
        )
        ' A failed line fetch for any one owner ends the job, so owners later in the summary are
        ' not processed.
        If Not cacheItem2.Success Then Return JobCriticalErrorResult(cacheItem2)

        ' An owner with no lines gets no file, no email and no stamps. Its only trace is the
        ' Emailing info line logged above.
        If Not cacheItem2.IsEmpty Then

          'create the csv file
          Dim exportFileName As String = $"Asset Repatriation - {suggestedOwnerClientName} - {APSV.SysDate:dd MMMM yyyy}.csv"
          Dim exportModel As New CSVExportModel
          With exportModel
            .OutputFilename = exportFileName
            .DataSource = cacheItem2.Data

            ' These are the same 13 captions in the same order as the all-owners export, but read
            ' from this list's own fields. Only Date Received is formatted.
            .Columns = New List(Of CSVColumn)({New CSVColumn With {.Caption = "Serial No", .FieldName = SalesOrderLine_RepatList.Fields.ASSETSERIALNO},
                                               New CSVColumn With {.Caption = "Asset Type", .FieldName = SalesOrderLine_RepatList.Fields.ASSETTYPENAME},
                                               New CSVColumn With {.Caption = "Manufacturer", .FieldName = SalesOrderLine_RepatList.Fields.MANUFACTURERNAME},
                                               New CSVColumn With {.Caption = "Model", .FieldName = SalesOrderLine_RepatList.Fields.ASSETMODELNAME},
                                               New CSVColumn With {.Caption = "Year", .FieldName = SalesOrderLine_RepatList.Fields.MANUFACTUREYEAR},
                                               New CSVColumn With {.Caption = "Badge", .FieldName = SalesOrderLine_RepatList.Fields.BADGECLIENTNAME},
                                               New CSVColumn With {.Caption = "Label", .FieldName = SalesOrderLine_RepatList.Fields.LABELCLIENTNAME},
                                               New CSVColumn With {.Caption = "GUID", .FieldName = SalesOrderLine_RepatList.Fields.MANUFACTURERSERIALNO},
                                               New CSVColumn With {.Caption = "Module Serial No", .FieldName = SalesOrderLine_RepatList.Fields.MODULESERIALNO},
                                               New CSVColumn With {.Caption = "Date Received", .FieldName = SalesOrderLine_RepatList.Fields.COMPOSITEDELIVERYDATE, .Format = Constants.Format.Date},
                                               New CSVColumn With {.Caption = "CO Number", .FieldName = SalesOrderLine_RepatList.Fields.SALESORDERNO},
                                               New CSVColumn With {.Caption = "Consignment Client", .FieldName = SalesOrderLine_RepatList.Fields.CONSIGNMENTCLIENTNAME},
                                               New CSVColumn With {.Caption = "Originator", .FieldName = SalesOrderLine_RepatList.Fields.ORIGINATORCLIENTNAME}
                                              })
          End With
          Dim csvFileExportHelper As New CSVExportHelper(exportModel)
          ' An export failure ends the whole job, not just this owner. Owners processed earlier
          ' have already been emailed and stamped.
          If Not csvFileExportHelper.ExportCSVFile Then Return JobCriticalErrorResult($"{"An error occurred while"} creating the CSV file:{vbNewLine}{vbNewLine}{csvFileExportHelper.ErrorMessage}")

          'send the email
          Dim jobHelperResult As JobHelperResult

          jobHelperResult = SendEmail(suggestedOwnerClientID, suggestedOwnerClientName, csvFileExportHelper.FileFullName)

          ' A send failure is recorded as an error and moves on to the next owner. This owner's
          ' lines stay unstamped, so they are not marked as emailed.
          If jobHelperResult.IsCriticalError Then
            AddError(jobHelperResult.CriticalErrorMessage)
            Continue For
          End If

          'cycle through records and stamp
          For Each dataRow As DataRow In cacheItem2.Data.Rows
            ' Stamps go one line at a time, and a failure ends the job. At that point the current
            ' owner's email has already been sent, and only part of its lines may be stamped.
            Dim procResult As ProcResult = DataLayer.SalesOrderLine_RepatSuggestedOwnerEmailSent.Execute(dataRow.Field(Of Integer)(SalesOrderLine_RepatList.Fields.SALESORDERLINEID))
            If Not procResult.Success Then Return JobCriticalErrorResult(procResult)
          Next

        End If
      Next dr

      ' This completion result is returned even when some owners' emails failed. Those failures
      ' appear only as errors added during the loop.
      Return JobCompletionResult

    End Function

    ''' <summary>
    ''' Builds and sends one owner's email. The recipient list is fetched for the given owner ID,
    ''' and the config is fetched again on every call. The body is the config's
    ''' REPATRIATION_OWNERNOTIFICATIONEMAILTEXT value, and each failure comes back as a
    ''' JobHelperResult built from an error message.
    ''' </summary>
    Private Function SendEmail(ByVal suggestedOwnerClientID As Integer, ByVal suggestedOwnerClientName As String, ByVal attachmentFilePath As String) As JobHelperResult

      'get the recipients
      Dim cacheItem As CacheItem = DataLayer.RepatAsset_SuggestedOwnerRecipientList.Get(suggestedOwnerClientID)
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage)
      End If

      'get the email text
      Dim configCacheItem As CacheItem = DataLayer.Config.Get
      If Not configCacheItem.Success Then
        Return New JobHelperResult(configCacheItem.ExtendedErrorMessage)
      End If
      ' The body is read from row 0 below, so a config result that is not a single row stops this
      ' owner's email.
      If Not configCacheItem.IsSingleRow Then
        Return New JobHelperResult(configCacheItem.SingleRowDataErrorMessage)
      End If

      Dim emailHelper As EmailHelper
      Dim jobHelperResult As JobHelperResult

      emailHelper = New EmailHelper(DAL.Constants.Enums.RemoteServer.RepatAssetEmail) With {
        .Subject = $"Asset Repatriation - {suggestedOwnerClientName} - {APSV.SysDate:dd MMMM yyyy}",
        .Body = configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPATRIATION_OWNERNOTIFICATIONEMAILTEXT)
      }

      emailHelper.AddAttachment(attachmentFilePath)

      ' Recipient rows give an address, a display name, and CC and BCC flag columns. A failure
      ' here returns before Send, and the caller then skips stamping this owner's lines.
      jobHelperResult = emailHelper.AddRecipientData(cacheItem, RepatAsset_SuggestedOwnerRecipientList.Fields.EMAILADDRESS, RepatAsset_SuggestedOwnerRecipientList.Fields.DISPLAYNAME, RepatAsset_SuggestedOwnerRecipientList.Fields.ISCC, RepatAsset_SuggestedOwnerRecipientList.Fields.ISBCC)
      If jobHelperResult.IsCriticalError Then Return jobHelperResult

      Return emailHelper.Send()

    End Function
  End Class

End Namespace
