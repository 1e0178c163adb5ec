' Turns pending report-file records into uploaded CSV reports. Execute first refreshes the
' records, then reads the pending list and handles each row in turn: it builds a document name,
' picks the CSV export that matches the row's report type, and then either marks the record
' inactive when no data came back or uploads the file and stores its file reference. Any failure
' returns a critical error at once, so rows already handled keep their saved changes and later
' rows are not touched. The data-layer cache is expired after each uploaded row.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Jobs
    Public Class ClientReportGenerator
        Inherits BaseJob

#Region " Public Constructors "
        ''' <summary>
        ''' Initializes a new instance of a ClientReportGenerator class.
        ''' </summary>
        Public Sub New(ByVal jobExecution As Models.JobExecution)
            MyBase.New(jobExecution)
        End Sub
#End Region

#Region " Public Methods "
        Public Overrides Function Execute() As GALROREN.Common.Jobs.Models.JobExecutionResult

            ' Refresh all the ReportFile records
            Me.AddInfo("Refreshing Report File records ...", True)
            ' The refresh has to run before the pending list is read, so that the list reflects
            ' the refreshed records.
            Dim RefreshResult As ProcResult = DataLayer.ReportFile_Refresh.Execute()
            If Not RefreshResult.Success Then Return JobCriticalErrorResult(RefreshResult)

            ' Get the ReportFiles that hadn't already icnidcated that reprot generation was pending
            Dim ReportFiles As CacheItem = DataLayer.ReportFile_Pending.Get()
            If Not ReportFiles.Success Then Return JobCriticalErrorResult(ReportFiles)

            ' Log that we're generating reports
            If ReportFiles.Data.Rows.Count > 0 Then Me.AddInfo("Generating Reports ...", True)

            ' Loop through each ReportFile and deal with each one
            For Each FileRow As System.Data.DataRow In ReportFiles.Data.Rows

                ' Get the ClientID, ReportFileID, Report Type
                Dim ReportFileID As Integer? = FileRow.Field(Of Integer?)(ReportFile_Pending.Fields.REPORTFILEID)
                Dim ClientID As Integer? = FileRow.Field(Of Integer?)(ReportFile_Pending.Fields.CLIENTID)
                Dim ClientRef As String = FileRow.Field(Of String)(ReportFile_Pending.Fields.CLIENTREF)
                Dim ReportTypeID As Integer? = FileRow.Field(Of Integer?)(ReportFile_Pending.Fields.REPORTTYPEID)
                ' Removes every "& " so that a type name such as "Sales & Returns" becomes "Sales
                ' Returns" in the document name.
                Dim ReportTypeName As String = FileRow.Field(Of String)(ReportFile_Pending.Fields.REPORTTYPENAME).Replace("& ", "")
                ' Field(Of Date) throws on a DBNull value, so FROMDATE and TODATE must be filled
                ' for every pending row.
                Dim StartDate As Date = FileRow.Field(Of Date)(ReportFile_Pending.Fields.FROMDATE)
                Dim EndDate As Date = FileRow.Field(Of Date)(ReportFile_Pending.Fields.TODATE)
                Dim DocumentName As String

                ' Monthly rows take their date part from the stored DATERANGETEXT. Other rows
                ' format both dates as dd-MM-yyyy, giving for example "ABC Asset Storage" followed
                ' by the two dates joined by " - ".
                If FileRow.Field(Of Boolean)(ReportFile_Pending.Fields.ISMONTH) Then
                    DocumentName = String.Format("{0} {1} {2}", ClientRef, ReportTypeName, FileRow.Field(Of String)(ReportFile_Pending.Fields.DATERANGETEXT))
                Else
                    DocumentName = String.Format("{0} {1} {2:dd-MM-yyyy} - {3:dd-MM-yyyy}", ClientRef, ReportTypeName, StartDate, EndDate)
                End If

                ' Log that we're processing this ReportFile
                Me.AddInfo(DocumentName)

                ' Starts as Nothing, so a report type that matches no Case below can be detected
                ' after the Select.
                Dim CSV As Structures.JobHelperResult = Nothing
                Dim ReportCSV As String
                Dim UploadResult As Helpers.FileUploadHelperResult

                ' A null ReportTypeID matches no Case, so it also leaves CSV as Nothing and ends
                ' in the invalid-type error.
                Select Case ReportTypeID

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_ProcessingSummary

                        ' Processing Summary Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_ProcessingSummary(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_CheckedInBreakdown

                        ' Checked In Breakdown Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_CheckedInBreakdown(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_StockCageReSortBreakdown

                        ' Stock shelf re-sort breakdown report
                        CSV = CSVReportHelper.ExportSalesOrderLine_StockCageReSortBreakdown(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_ProcessingBreakdown

                        ' Processing Breakdown Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_ProcessingBreakdown(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_DestructionBreakdown

                        ' Destruction Breakdown Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_DestructionBreakdown(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_CheckInPhotoBreakdown

                        ' Checked In Photo Breakdown Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_CheckInPhotoBreakdown(consignmentClientID:=ClientID, dateFrom:=StartDate, dateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_AssetSummary

                        ' Asset Summary Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_AssetSummary(consignmentClientID:=ClientID, checkedInDateFrom:=StartDate, checkedInDateTo:=EndDate)

                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_AssetBreakdown

                        ' Asset Breakdown Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_AssetBreakdown(consignmentClientID:=ClientID, checkedInDateFrom:=StartDate, checkedInDateTo:=EndDate)

                    ' Reuses the asset summary export with positional arguments: the client, five
                    ' Nothing values, the two dates, two more Nothing values, then the flags True
                    ' and False.
                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_AbbreviatedSummary

                        ' Stocked Within 72 Hours Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_AssetSummary(ClientID, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, Nothing, True, False)

                    ' Reuses the asset breakdown export with the same positional layout as the
                    ' abbreviated summary, ending in True and False.
                    Case DAL.Constants.Enums.ReportType.SalesOrderLine_AbbreviatedBreakdown

                        ' Stocked within 72 hours Summary Report
                        CSV = CSVReportHelper.ExportSalesOrderLine_AssetBreakdown(ClientID, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, Nothing, True, False)

                    Case DAL.Constants.Enums.ReportType.AssetStorage

                        ' Asset Storage Report
                        CSV = CSVReportHelper.ExportAssetStorage(FromDate:=StartDate, ToDate:=EndDate, ConsignmentClientID:=ClientID)

                    Case DAL.Constants.Enums.ReportType.AssetStorage_Summary

                        ' Asset Storage Summary Report
                        CSV = CSVReportHelper.ExportAssetStorage_Summary(FromDate:=StartDate, ToDate:=EndDate, ConsignmentClientID:=ClientID)

                End Select

                ' Check the result
                If CSV Is Nothing Then

                    ' Report type that was not catered for above
                    Return JobCriticalErrorResult(String.Format("Invalid ReportTypeID: {0}", ReportTypeID))

                ElseIf CSV.IsCriticalError Then

                    ' There's been an error generating the ReportCSV
                    Return JobCriticalErrorResult(CSV.CriticalErrorMessage)

                Else

                    ' We now have the ReportCSV created
                    ReportCSV = CSV.Information

                    'Check if data was generated
                    If ReportCSV Is Nothing Then
                        'No data - Run update IsActive flag
                        Dim IsActiveUpdate As ProcResult = DataLayer.ReportFile_IsActive.Save(False, ReportFileID)
                        ' Continue For skips both the upload and the cache flush, so an empty
                        ' report leaves the record inactive and without a file reference.
                        If Not IsActiveUpdate.Success Then Return JobCriticalErrorResult(IsActiveUpdate)
                        Continue For
                    Else
                        ' We now need to upload the file
                        UploadResult = FileUploadHelper.UploadFile(ReportCSV, DAL.Constants.Enums.FileSubType.ReportFile, ClientID, DocumentName, deleteSourceFile:=True) ' Removed the .xlsx extension, now just a CSV
                        ' The message reads "An error occurred while uploading the file:", then
                        ' two line breaks, then "* " and the helper's message.
                        If UploadResult.IsCriticalError Then Return JobCriticalErrorResult(String.Format("{0} uploading the file:{1}{1}* {2}", "An error occurred while", vbNewLine, UploadResult.CriticalErrorMessage))

                        ' Store the reference
                        Dim AddResult As ProcResult = DataLayer.ReportFile_FileRefID.Save(UploadResult.FileRefID, ReportFileID)
                        ' The file reference is stored only after the upload succeeds, so a record
                        ' never points at a file that failed to upload.
                        If Not AddResult.Success Then Return JobCriticalErrorResult(AddResult)
                    End If
                End If

                ' Flush the cache
                DataLayer.ExpireAllCache()

            Next

            ' Return the job result
            Return Me.JobCompletionResult

        End Function

#End Region

    End Class
End Namespace
