Imports GALROREN.Common.DAL
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Helpers

    Partial Public Class CSVReportHelper

#Region "Exports"

        ''' <summary>
        ''' Builds the Client Destruction Breakdown CSV for one consignment client over dateFrom to
        ''' dateTo. The optional IDs narrow the destruction list query. It returns an error result
        ''' if the client or data lookup fails or the export fails, and an empty result when nothing
        ''' matches. openFileInExcel is passed straight to the export so the file can open once
        ''' written.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_DestructionBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As Structures.JobHelperResult

            Dim clientResult As DAL.Framework.CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            ' Client lookup failure ends the export before any file name is built or data is
            ' queried.
            If Not clientResult.Success Then Return New Structures.JobHelperResult(clientResult.ExtendedErrorMessage)

            ' This relies on a successful Get returning at least one row. Rows(0) throws rather
            ' than returning an error result if the client row is absent.
            Dim clientName As String = clientResult.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)

            ' The client name goes into the file name unchanged, followed by both range dates in
            ' day, short month and year form.
            Dim outputFilename As String = $"{clientName} Client Destruction Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Get takes its filters in its own order (model, type, client, contract, service
            ' type), not this method's order. They are all Integer?, so swapped arguments still
            ' compile and silently filter on the wrong field.
            Dim dataResult As DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not dataResult.Success Then Return New Structures.JobHelperResult(errorMessage:=dataResult.ExtendedErrorMessage)
            ' An empty data set returns a result with neither a filename nor an error. Callers
            ' must treat that as "nothing to report", not as a failure, and no file is written.
            If GeneralHelpers.IsEmpty(dataResult.Data) Then Return New Structures.JobHelperResult

            ' The column list order is the column order in the CSV. Each FieldName must name a
            ' column in the destruction list data. Captions embed vbCrLf so the spreadsheet shows
            ' two-line headers.
            Dim exportModel As New CSVExportHelper.Model.CSVExportModel() With
                {
                    .OutputFilename = outputFilename,
                    .DataSource = dataResult.Data,
                    .Columns = New List(Of CSVExportHelper.Model.CSVColumn)({
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Serial No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.ASSETSERIALNO},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Service" & vbCrLf & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.SERVICETYPENAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.SERVICECONTRACTNAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Foreign" & vbCrLf & "Asset", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.ISFOREIGNASSET, .IsBoolean = True, .Format = CSVExportHelper.Constant.Constants.Format.YesNull},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.ASSETTYPENAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.ASSETMODELNAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Consignment" & vbCrLf & "Order No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.SALESORDERNO},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Destroyed" & vbCrLf & "Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.DESTROYEDDATE, .Format = CSVExportHelper.Constant.Constants.Format.Date},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Certificate of" & vbCrLf & "Destruction", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.DESTRUCTIONCERTIFICATENO},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Current Summary" & vbCrLf & "Report Category", .FieldName = DAL.Silos.SalesOrderLine_ProcessingDestructionList.Fields.ASSETREPORTSTATUSNAME}
                            })
            }
            ' The helper takes the whole model up front. ExportCSVFile then reports success as a
            ' Boolean, with details in ErrorMessage.
            Dim export As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading, a blank line, then the helper's own message form the error text. A
            ' failed export returns no filename.
            If Not export.ExportCSVFile(openFileInExcel) Then Return New Structures.JobHelperResult($"{ "An error occurred while" } exporting the Client Destruction Breakdown Report:{ vbCrLf }{ vbCrLf }{ export.ErrorMessage }")

            ' FileFullName is the path the helper actually wrote. It may differ from
            ' outputFilename, which holds only the name.
            Return New Structures.JobHelperResult(filename:=export.FileFullName)

        End Function

        ''' <summary>
        ''' Builds the Client Summary CSV of asset counts and percentages per processing stage for
        ''' one consignment client. isAbbreviated changes only the file name and its date here; the
        ''' column set is the same either way. Date ranges and IDs are optional filters handed to
        ''' the summary query.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_AssetSummary(consignmentClientID As Integer?, Optional filterSalesOrderID As Integer? = Nothing, Optional filterServiceTypeID As Integer? = Nothing, Optional filterServiceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional checkedInDateFrom As Date? = Nothing, Optional checkedInDateTo As Date? = Nothing, Optional actualDeliveryDateFrom As Date? = Nothing, Optional actualDeliveryDateTo As Date? = Nothing, Optional isAbbreviated As Boolean = False, Optional openFileInExcel As Boolean = False) As Structures.JobHelperResult

            Dim clientResult As DAL.Framework.CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientResult.Success Then Return New Structures.JobHelperResult(clientResult.ExtendedErrorMessage)

            ' This makes the same single-row assumption as the destruction report. The first row's
            ' name is taken as the client name.
            Dim clientName As String = clientResult.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)

            ' The abbreviated report names the file after checkedInDateTo, and the full report
            ' after the system date. The If picks a Date? in both branches, so callers of the
            ' abbreviated report are expected to supply checkedInDateTo.
            Dim outputFilename As String = $"{clientName} {If(isAbbreviated, "Client Abbreviated Summary Report", "Client Summary Report")} - {If(isAbbreviated, checkedInDateTo, APSV.SysDate):dd MMM yyyy}.csv"

            ' This argument order follows Get, not this method's signature. The paired Date?
            ' ranges and the Integer? IDs share types, so a swap compiles and quietly applies the
            ' wrong filter.
            Dim dataResult As DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLine_Summary_ReportList.Get(assetModelID, assetTypeID, consignmentClientID, actualDeliveryDateFrom, actualDeliveryDateTo, checkedInDateFrom, checkedInDateTo, filterSalesOrderID, filterServiceContractID, filterServiceTypeID)
            If Not dataResult.Success Then Return New Structures.JobHelperResult(errorMessage:=dataResult.ExtendedErrorMessage)
            ' No rows means an empty result and no CSV file. This is distinct from the error
            ' result returned just above.
            If GeneralHelpers.IsEmpty(dataResult.Data) Then Return New Structures.JobHelperResult

            ' Count columns are each followed by their percentage column, and the stage groups end
            ' with Total and the storage counts. Keep each count beside its percentage when
            ' reordering, since the list order is the file order.
            Dim exportModel As New CSVExportHelper.Model.CSVExportModel() With
                {
                    .OutputFilename = outputFilename,
                    .DataSource = dataResult.Data,
                    .Columns = New List(Of CSVExportHelper.Model.CSVColumn)({
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.ASSETTYPENAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.ASSETMODELNAME},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Consignment Arrived" & vbCrLf & "Awaiting Check In", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CONSIGNMENTARRIVEDWAITINGCHECKINCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Consignment Arrived" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALCONSIGNMENTARRIVEDPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Checked In Service" & vbCrLf & "Contract Req", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CHECKEDINSERVICECONTRACTREQCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Checked In Service" & vbCrLf & "Contract Req (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CHECKEDINSERVICECONTRACTREQPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Check In" & vbCrLf & "Photo Taken", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CHECKINPHOTOCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Checked In" & vbCrLf & "Photo Req", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CHECKEDINPHOTOREQCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Checked In" & vbCrLf & "Photo Req (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.CHECKEDINPHOTOREQPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "WIP Waiting" & vbCrLf & "Processing", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.WIPWAITINGPROCESSINGCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "WIP Waiting" & vbCrLf & "Decision", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.WIPWAITINGDECISIONCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "WIP" & vbCrLf & "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALWIPCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "WIP" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALWIPPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Transferred", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TRANSFERREDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Transferred" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALTRANSFERREDPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Other Party" & vbCrLf & "Outstanding", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.RETURNTOOTHERPARTYOUTSTANDINGCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Other Party" & vbCrLf & "Dispatched", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.RETURNTOOTHERPARTYDISPATCHEDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Other Party" & vbCrLf & "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOOTHERPARTYCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Other Party" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOOTHERPARTYPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Scrap" & vbCrLf & "Waiting", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.SCRAPWAITINGCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Scrap" & vbCrLf & "Destroyed", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.SCRAPDESTROYEDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Scrap" & vbCrLf & "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALSCRAPCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Scrap" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALSCRAPPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Manufacturer" & vbCrLf & "Outstanding", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTUREROUTSTANDINGCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Manufacturer" & vbCrLf & "Outstanding (Stock Cages)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTURERLOCATIONCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Manufacturer" & vbCrLf & "Dispatched", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTURERDISPATCHEDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Manufacturer" & vbCrLf & "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOMANUFACTURERCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Return To Manufacturer" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOMANUFACTURERPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Refurbished" & vbCrLf & "Outstanding", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDOUTSTANDINGCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Refurbished" & vbCrLf & "Outstanding (Stock Cages)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDLOCATIONCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Refurbished" & vbCrLf & "Dispatched", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDDISPATCHEDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Refurbished" & vbCrLf & "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALREFURBISHEDCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Refurbished" & vbCrLf & "Total (%)", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALREFURBISHEDPERCENTAGE, .Format = CSVExportHelper.Constant.Constants.Format.Percentage2DP},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Total", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.TOTALCOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Assets In" & vbCrLf & "Storage", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.INSTORAGECOUNT},
                                New CSVExportHelper.Model.CSVColumn() With {.Caption = "Assets In Stock and" & vbCrLf & "Not In Storage", .FieldName = DAL.Silos.SalesOrderLine_Summary_ReportList.Fields.INSTOCKNOTINSTORAGECOUNT}
                            })
            }
            Dim export As New CSVExportHelper.CSVExportHelper(exportModel)
            ' On failure only the error message comes back, so callers get no partial file path.
            If Not export.ExportCSVFile(openFileInExcel) Then Return New Structures.JobHelperResult($"{ "An error occurred while" } exporting the Client Summary Report:{ vbCrLf }{ vbCrLf }{ export.ErrorMessage }")

            ' The success result carries the written file's full path for the caller to open or
            ' attach.
            Return New Structures.JobHelperResult(filename:=export.FileFullName)

        End Function

#End Region

    End Class

End Namespace
