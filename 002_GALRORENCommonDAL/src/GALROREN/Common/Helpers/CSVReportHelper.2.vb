Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper
        ''' <summary>
        ''' Builds the stocktake cage re-sort breakdown for one client over dateFrom to dateTo. The
        ''' optional IDs only narrow the rows. The first result argument carries an error message
        ''' and the second the written file's full path. When no rows match, both are Nothing, so
        ''' callers must treat "no message and no path" as an empty report, not a failure.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_StockCageReSortBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client is fetched first because its name goes into the output file name. A
            ' failed lookup returns before the asset list is queried.
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' Only the first row is read, and the name is used verbatim in the file name.
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' Both dates are formatted as two-digit day, abbreviated month name and four-digit
            ' year. Interpolation uses the current culture, so the month text follows the
            ' machine's culture.
            Dim exportFilename As String = $"{clientName} Client Stocktake Assets Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Get takes the filters as model, type, client, contract, then service type, which is
            ' a different order from this method's parameters. All of them are Integer?, so a
            ' swapped argument still compiles and silently filters on the wrong field.
            Dim SalesOrderLine_ProcessingStocktakeAssetListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            ' The data-layer error is passed through unchanged, with no report-specific prefix.
            ' Only export failures get the wrapped message.
            If Not SalesOrderLine_ProcessingStocktakeAssetListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingStocktakeAssetListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' An empty list is not an error. No file is written and the result carries neither a
            ' message nor a path.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingStocktakeAssetListCacheItem.Data) Then
                Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' The list order here is the CSV column order. Each caption with vbNewLine embeds a
            ' line break inside the header text. Only the date column carries a Format; the others
            ' are written as they come from the data.
            Dim exportModel As New Model.CSVExportModel() With {
                .OutputFilename = exportFilename,
                .DataSource = SalesOrderLine_ProcessingStocktakeAssetListCacheItem.Data,
                .Columns = New List(Of Model.CSVColumn) From {
                    New Model.CSVColumn() With {.Caption = "Serial No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.ASSETSERIALNO},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.SERVICETYPENAME},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Contract", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.SERVICECONTRACTNAME},
                    New Model.CSVColumn() With {.Caption = "Asset" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.ASSETTYPENAME},
                    New Model.CSVColumn() With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.ASSETMODELNAME},
                    New Model.CSVColumn() With {.Caption = "Consignment" & vbNewLine & "Order No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.SALESORDERNO},
                    New Model.CSVColumn() With {.Caption = "Stock Cage" & vbNewLine & "Re-Sort Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.STOCKCAGERESORTDATE, .Format = Constant.Constants.Format.Date},
                    New Model.CSVColumn() With {.Caption = "Current Summary" & vbNewLine & "Report Category", .FieldName = DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.Fields.ASSETREPORTSTATUSNAME}
                }
            }
            ' openFileInExcel is passed straight through. This method only decides whether the
            ' export succeeded, from the Boolean returned.
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' This yields "An error occurred while exporting the Client Stocktake Assets
                ' Breakdown Report:", two line breaks (one blank line), then the helper's own
                ' ErrorMessage.
                Return New JobHelperResult(String.Format("{0} exporting the Client Stocktake Assets Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' The third argument is False on every return in these methods, including success.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Builds the per-asset processing breakdown for one client over the date range. It follows
        ''' the same flow and result contract as the stocktake report: lookup errors pass through,
        ''' an empty list gives no message and no path, and export errors are wrapped.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_ProcessingBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' The dates use the same culture-dependent pattern as the other reports' file names.
            Dim exportFilename As String = $"{clientName} Client Processing Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' The filter arguments are again in model, type, client, contract, service type order,
            ' unlike this method's signature. Keep that order when editing.
            Dim SalesOrderLine_ProcessingListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not SalesOrderLine_ProcessingListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' No rows means no file and no error message.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingListCacheItem.Data) Then
                Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' After the location, order and transfer columns, each test stage (Visual, Functional,
            ' Load/Soundness, Cleaning, Packing) has five columns in the same order: passed
            ' without repair, passed with repair, non-critical failure, critical failure,
            ' processed. The pass columns use PassNull, the failure columns FailNull and the
            ' processed column YesNull, all with IsBoolean set. A new stage should keep both the
            ' order and that pairing of formats. The stock location is split across three columns:
            ' handling unit, stock cage ref and layer.
            Dim exportModel As New Model.CSVExportModel() With {
                .OutputFilename = exportFilename,
                .DataSource = SalesOrderLine_ProcessingListCacheItem.Data,
                .Columns = New List(Of Model.CSVColumn) From {
                    New Model.CSVColumn() With {.Caption = "Serial No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ASSETSERIALNO},
                    New Model.CSVColumn() With {.Caption = "Current" & vbNewLine & "Handling Unit", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Stock Cage" & vbNewLine & "Ref", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.INSTOCKSTOCKCAGESTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Layer", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.SERVICETYPENAME},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Contract", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.SERVICECONTRACTNAME},
                    New Model.CSVColumn() With {.Caption = "Asset" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ASSETTYPENAME},
                    New Model.CSVColumn() With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ASSETMODELNAME},
                    New Model.CSVColumn() With {.Caption = "Consignment" & vbNewLine & "Order No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.SALESORDERNO},
                    New Model.CSVColumn() With {.Caption = "Dispatch" & vbNewLine & "Order No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.DISPATCHORDERNOTEXT},
                    New Model.CSVColumn() With {.Caption = "Dispatch" & vbNewLine & "Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.DISPATCHEDDATE, .Format = Constant.Constants.Format.Date},
                    New Model.CSVColumn() With {.Caption = "Dispatch Pallet" & vbNewLine & "Ref", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Layer" & vbNewLine & "Ref", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.DISPATCHLAYERSTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Transfer From" & vbNewLine & "Consignment", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.TRANSFERFROMSALESORDERNO},
                    New Model.CSVColumn() With {.Caption = "Transfer From" & vbNewLine & "Originator", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.TRANSFERFROMORIGINATORCLIENTNAME},
                    New Model.CSVColumn() With {.Caption = "Transfer To" & vbNewLine & "Consignment", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.TRANSFERTOSALESORDERNO},
                    New Model.CSVColumn() With {.Caption = "Destroyed" & vbNewLine & "Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.DESTROYEDDATE, .Format = Constant.Constants.Format.Date},
                    New Model.CSVColumn() With {.Caption = "Critical Failure" & vbNewLine & "Category", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.CRITICALFAILURECATEGORYNAME},
                    New Model.CSVColumn() With {.Caption = "Processing" & vbNewLine & "Complete Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.COMPOSITEPROCESSINGCOMPLETEDATE, .Format = Constant.Constants.Format.Date},
                    New Model.CSVColumn() With {.Caption = "Visual Test" & vbNewLine & "Passed Without Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISVISUALTESTPASS, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Visual Test" & vbNewLine & "Passed With Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISVISUALTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Visual Test" & vbNewLine & "Non-Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISVISUALTESTFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Visual Test" & vbNewLine & "Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISVISUALTESTCRITICALFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Visual Test" & vbNewLine & "Processed", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASVISUALTESTCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Functional Test" & vbNewLine & "Passed Without Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISFUNCTIONALTESTPASS, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Functional Test" & vbNewLine & "Passed With Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISFUNCTIONALTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Functional Test" & vbNewLine & "Non-Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISFUNCTIONALTESTFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Functional Test" & vbNewLine & "Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISFUNCTIONALTESTCRITICALFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Functional Test" & vbNewLine & "Processed?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASFUNCTIONALTESTCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Load/Soundness Test" & vbNewLine & "Passed Without Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISLOADTESTPASS, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Load/Soundness Test" & vbNewLine & "Passed With Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISLOADTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Load/Soundness Test" & vbNewLine & "Non-Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISLOADTESTFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Load/Soundness Test" & vbNewLine & "Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISLOADTESTCRITICALFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Load/Soundness Test" & vbNewLine & "Processed?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASLOADTESTCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Cleaning" & vbNewLine & "Passed Without Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISCLEANINGCHECKPASS, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Cleaning" & vbNewLine & "Passed With Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISCLEANINGCHECKPASSAFTERREPAIR, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Cleaning" & vbNewLine & "Non-Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISCLEANINGCHECKFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Cleaning" & vbNewLine & "Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISCLEANINGCHECKCRITICALFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Cleaning" & vbNewLine & "Processed?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASCLEANINGCHECKCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Packing" & vbNewLine & "Passed Without Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISPACKINGPASS, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Packing" & vbNewLine & "Passed With Repair?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISPACKINGPASSAFTERREPAIR, .IsBoolean = True, .Format = Constant.Constants.Format.PassNull},
                    New Model.CSVColumn() With {.Caption = "Packing" & vbNewLine & "Non-Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISPACKINGFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Packing" & vbNewLine & "Critical Failure?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ISPACKINGCRITICALFAIL, .IsBoolean = True, .Format = Constant.Constants.Format.FailNull},
                    New Model.CSVColumn() With {.Caption = "Packing" & vbNewLine & "Processed?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASPACKINGCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Completed Processing" & vbNewLine & "Without Critical Fail?", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.HASPROCESSINGCOMPLETE, .IsBoolean = True, .Format = Constant.Constants.Format.YesNull},
                    New Model.CSVColumn() With {.Caption = "Current Summary" & vbNewLine & "Report Category", .FieldName = DAL.Silos.SalesOrderLine_ProcessingList.Fields.ASSETREPORTSTATUSNAME}
                }
            }
            ' Same exporter use as the other reports. The file is only reported as written when
            ' ExportCSVFile returns True.
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' This gives the fixed prefix, the report name, a colon, a blank line, then the
                ' helper's ErrorMessage.
                Return New JobHelperResult(String.Format("{0} exporting the Client Processing Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' The path comes from the helper, not from exportFilename, because the helper decides
            ' where the file lands.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Builds the foreign asset decision breakdown for one client over the date range. It has
        ''' the same result contract: an error message, or the file path, or neither when no rows
        ''' match.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_ForeignAssetDecisionBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' The file name embeds the client name and both dates in the same day, abbreviated
            ' month and year pattern.
            Dim exportFilename As String = $"{clientName} Client Foreign Asset Decision Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' The filters are passed as model, type, client, contract, service type. A reordering
            ' here would still compile, because every filter is Integer?.
            Dim SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' An empty decision list returns without writing a file or setting a message.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.Data) Then
                Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' Unlike the processing report, the stock cage ref and layer come as one full-name
            ' column here. The decision column reads a date-time field but is given the Date
            ' format, so only the date part is intended for output.
            Dim exportModel As New Model.CSVExportModel() With {
                .OutputFilename = exportFilename,
                .DataSource = SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.Data,
                .Columns = New List(Of Model.CSVColumn) From {
                    New Model.CSVColumn() With {.Caption = "Serial No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.ASSETSERIALNO},
                    New Model.CSVColumn() With {.Caption = "Current" & vbNewLine & "Handling Unit", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.HANDLINGUNITSTOCKLOCATIONNAME},
                    New Model.CSVColumn() With {.Caption = "Current Stock Cage" & vbNewLine & "Ref & Layer", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.SERVICETYPENAME},
                    New Model.CSVColumn() With {.Caption = "Service" & vbNewLine & "Contract", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.SERVICECONTRACTNAME},
                    New Model.CSVColumn() With {.Caption = "Check In" & vbNewLine & "Status", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.ASSETMATCHTYPENAME},
                    New Model.CSVColumn() With {.Caption = "Asset" & vbNewLine & "Type", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.ASSETTYPENAME},
                    New Model.CSVColumn() With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.ASSETMODELNAME},
                    New Model.CSVColumn() With {.Caption = "Consignment" & vbNewLine & "Order No", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.SALESORDERNO},
                    New Model.CSVColumn() With {.Caption = "Foreign Asset" & vbNewLine & "Decision Date", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.FOREIGNASSETDECISIONDATETIME, .Format = Constant.Constants.Format.Date},
                    New Model.CSVColumn() With {.Caption = "Current Summary" & vbNewLine & "Report Category", .FieldName = DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.Fields.ASSETREPORTSTATUSNAME}
                }
            }
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' The wrapped message names this report so callers showing several export errors
                ' can tell them apart. The helper's ErrorMessage follows a blank line.
                Return New JobHelperResult(String.Format("{0} exporting the Client Foreign Asset Decision Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' A successful export returns the helper's full file path as the second argument, with
            ' no message.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function

    End Class
End Namespace
