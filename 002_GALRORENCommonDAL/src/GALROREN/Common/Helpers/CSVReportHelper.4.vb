Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions.System
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

        ''' <summary>
        ''' Exports one client's consigned assets to CSV and returns a JobHelperResult. The first
        ''' argument carries an error message and the second the exported file path. The result has
        ''' no message when it succeeds, and also when no rows match. With isAbbreviated set, the
        ''' file has 25 columns. Without it, 38 more are added, for 63 in all.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_AssetBreakdown(ByVal consignmentClientID As Integer?, Optional ByVal salesOrderID? As Integer = Nothing, Optional ByVal serviceTypeID? As Integer = Nothing, Optional ByVal serviceContractID? As Integer = Nothing, Optional ByVal assetTypeID? As Integer = Nothing, Optional ByVal assetModelID? As Integer = Nothing, Optional ByVal checkedInDateFrom? As Date = Nothing, Optional ByVal checkedInDateTo? As Date = Nothing, Optional ByVal actualDeliveryDateFrom? As Date = Nothing, Optional ByVal actualDeliveryDateTo? As Date = Nothing, Optional ByVal isAbbreviated As Boolean = False, Optional ByVal openFileInExcel As Boolean = False) As JobHelperResult
            Dim client = APSV.DataLayer.Client.Get(consignmentClientID)
            ' If the client lookup fails, no report data is queried and no file is written. The
            ' message from the data layer is passed back unchanged.
            If Not client.Success Then Return New JobHelperResult(client.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' This takes the first row without checking the count, so it relies on a successful
            ' lookup returning at least one row. The client name goes straight into the file name.
            Dim clientName = client.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            ' The abbreviated report is dated by checkedInDateTo and the full report by
            ' APSV.SysDate, both as dd MMM yyyy. If checkedInDateTo is Nothing, the interpolation
            ' writes nothing for the date and the name ends in " - .csv".
            Dim filename As String = $"{clientName} {If(isAbbreviated, "Client Abbreviated Breakdown Report", "Asset Breakdown Report")} - {If(isAbbreviated, checkedInDateTo, APSV.SysDate):dd MMM yyyy}.csv"

            ' The arguments here are positional and do not follow this method's parameter order.
            ' Model comes before type, delivery dates come before check-in dates, and service type
            ' comes last. Check the data layer signature before reordering anything.
            Dim getDataResult = APSV.DataLayer.SalesOrderLine_ReportList.Get(consignmentClientID, salesOrderID, assetModelID, assetTypeID, serviceContractID, actualDeliveryDateFrom, actualDeliveryDateTo, checkedInDateFrom, checkedInDateTo, serviceTypeID)
            If Not getDataResult.Success Then Return New JobHelperResult(getDataResult.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' When no rows match, the result has no error and no file name. Callers have to treat
            ' this as "nothing to export", not as a failure.
            If getDataResult.Data.IsEmpty Then Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)

            ' The order in which columns are added is the column order in the file. Each caption
            ' that contains vbCrLf is a two-line header.
            Dim columns As New List(Of CSVColumn)
            columns.Add(New CSVColumn With {.Caption = "Serial No", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETSERIALNO})
            columns.Add(New CSVColumn With {.Caption = "Service" + vbCrLf + "Type", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SERVICETYPENAME})
            columns.Add(New CSVColumn With {.Caption = "Service" + vbCrLf + "Contract", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SERVICECONTRACTNAME})
            columns.Add(New CSVColumn With {.Caption = "Asset" + vbCrLf + "Type", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETTYPENAME})
            columns.Add(New CSVColumn With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETMODELNAME})
            columns.Add(New CSVColumn With {.Caption = "Manufacturer", .FieldName = Silos.SalesOrderLine_ReportList.Fields.MANUFACTURERNAME})
            ' Only the full report includes the internal consignment order number.
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Consignment" + vbCrLf + "Order No", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SALESORDERNO})
            End If
            columns.Add(New CSVColumn With {.Caption = "Consignment" + vbCrLf + "Arrival Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ACTUALDELIVERYDATE, .Format = Constants.Format.Date})
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CHECKEDINDATE, .Format = Constants.Format.Date})
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "No Of Caps" + vbCrLf + "Replaced", .FieldName = Silos.SalesOrderLine_ReportList.Fields.NOOFCAPS})
            End If
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Status", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETMATCHTYPENAME})
            ' This flag and the two storage flags use Constants.Format.YesNo. The test-stage
            ' columns use the PassNull, FailNull and YesNull formats instead, so keep each format
            ' with its column.
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Photo?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASCHECKINPHOTO, .IsBoolean = True, .Format = Constants.Format.YesNo})
            columns.Add(New CSVColumn With {.Caption = "Current" + vbCrLf + "Asset Status", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETSTATUSNAME})
            columns.Add(New CSVColumn With {.Caption = "Last" + vbCrLf + "Processed Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.LASTPROCESSEDDATE, .Format = Constants.Format.Date})
            columns.Add(New CSVColumn With {.Caption = "Processing" + vbCrLf + "Complete Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.COMPOSITEPROCESSINGCOMPLETEDATE, .Format = Constants.Format.Date})
            If Not isAbbreviated Then
                ' Five stages follow: visual, functional, load/soundness, cleaning and packing.
                ' Each adds the same five columns in the same order: pass without repair, pass
                ' with repair, non-critical failure, critical failure, processed. That is 5 x 5 =
                ' 25 columns, all only in the full report.
                columns.Add(New CSVColumn With {.Caption = "Visual Test" + vbCrLf + "Passed Without Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISVISUALTESTPASS, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Visual Test" + vbCrLf + "Passed With Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISVISUALTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Visual Test" + vbCrLf + "Non-Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISVISUALTESTFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Visual Test" + vbCrLf + "Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISVISUALTESTCRITICALFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Visual Test" + vbCrLf + "Processed", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASVISUALTESTCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Functional Test" + vbCrLf + "Passed Without Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISFUNCTIONALTESTPASS, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Functional Test" + vbCrLf + "Passed With Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISFUNCTIONALTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Functional Test" + vbCrLf + "Non-Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISFUNCTIONALTESTFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Functional Test" + vbCrLf + "Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISFUNCTIONALTESTCRITICALFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Functional Test" + vbCrLf + "Processed?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASFUNCTIONALTESTCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Load/Soundness Test" + vbCrLf + "Passed Without Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISLOADTESTPASS, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Load/Soundness Test" + vbCrLf + "Passed With Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISLOADTESTPASSAFTERREPAIR, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Load/Soundness Test" + vbCrLf + "Non-Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISLOADTESTFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Load/Soundness Test" + vbCrLf + "Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISLOADTESTCRITICALFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Load/Soundness Test" + vbCrLf + "Processed?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASLOADTESTCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Cleaning" + vbCrLf + "Passed Without Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISCLEANINGCHECKPASS, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Cleaning" + vbCrLf + "Passed With Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISCLEANINGCHECKPASSAFTERREPAIR, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Cleaning" + vbCrLf + "Non-Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISCLEANINGCHECKFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Cleaning" + vbCrLf + "Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISCLEANINGCHECKCRITICALFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Cleaning" + vbCrLf + "Processed?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASCLEANINGCHECKCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Packing" + vbCrLf + "Passed Without Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISPACKINGPASS, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Packing" + vbCrLf + "Passed With Repair?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISPACKINGPASSAFTERREPAIR, .IsBoolean = True, .Format = Constants.Format.PassNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Packing" + vbCrLf + "Non-Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISPACKINGFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Packing" + vbCrLf + "Critical Failure?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISPACKINGCRITICALFAIL, .IsBoolean = True, .Format = Constants.Format.FailNull})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Packing" + vbCrLf + "Processed?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASPACKINGCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            If Not isAbbreviated Then
                ' This summary flag appears only in the full report. The abbreviated report keeps
                ' only the critical failure category and notes below.
                columns.Add(New CSVColumn With {.Caption = "Completed Processing" + vbCrLf + "Without Critical Fail?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASPROCESSINGCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            ' Both variants include the critical failure category and notes, even when the
            ' per-stage results are left out.
            columns.Add(New CSVColumn With {.Caption = "Critical" + vbCrLf + "Failure Category", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CRITICALFAILURECATEGORYNAME})
            columns.Add(New CSVColumn With {.Caption = "Critical" + vbCrLf + "Failure Notes", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CRITICALFAILSERVICEITEMNOTES})
            ' These stock position columns run from location down to layer, and both variants
            ' include them.
            columns.Add(New CSVColumn With {.Caption = "Location", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Warehouse" + vbCrLf + "Stock Location", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Handling" + vbCrLf + "Unit", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Stock Cage" + vbCrLf + "Ref", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKCAGESTOCKLOCATIONNAME})
            ' This "Layer" is the in-stock layer. The full report has a second column also
            ' captioned "Layer", for the dispatch layer. Since the headers are the same, anything
            ' reading the file by caption cannot tell them apart and must use position.
            columns.Add(New CSVColumn With {.Caption = "Layer", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Dispatch" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHEDDATE, .Format = Constants.Format.Date})
            ' Only the full report includes the dispatch details after the date: order, client,
            ' address, pallet and layer.
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Dispatch" + vbCrLf + "Order No", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHORDERNOTEXT})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Dispatch" + vbCrLf + "To Client", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHTOCLIENTNAME})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Dispatch" + vbCrLf + "To Address", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHTOCLIENTSHORTADDRESS})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Dispatch Pallet" + vbCrLf + "Ref", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Layer", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHLAYERSTOCKLOCATIONNAME})
            End If
            ' Both variants include the originator. Only the full report includes the transfer
            ' columns that follow.
            columns.Add(New CSVColumn With {.Caption = "Originator", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ORIGINATORCLIENTNAME})
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Transfer From" + vbCrLf + "Consignment", .FieldName = Silos.SalesOrderLine_ReportList.Fields.TRANSFERFROMSALESORDERNO})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Transfer From" + vbCrLf + "Originator", .FieldName = Silos.SalesOrderLine_ReportList.Fields.TRANSFERFROMORIGINATORCLIENTNAME})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Transfer To" + vbCrLf + "Consignment", .FieldName = Silos.SalesOrderLine_ReportList.Fields.TRANSFERTOSALESORDERNO})
            End If
            ' Both variants include the destruction date. Only the full report includes the
            ' storage flags after it.
            columns.Add(New CSVColumn With {.Caption = "Destruction" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DESTROYEDDATE, .Format = Constants.Format.Date})
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "In" + vbCrLf + "Storage?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISINSTORAGE, .IsBoolean = True, .Format = Constants.Format.YesNo})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "In Stock and" + vbCrLf + "Not In Storage?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISALLINSTOCKANDNOTINSTORAGE, .IsBoolean = True, .Format = Constants.Format.YesNo})
            End If
            columns.Add(New CSVColumn With {.Caption = "Report Category", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETREPORTSTATUSNAME})
            columns.Add(New CSVColumn With {.Caption = "Outcome", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETREPORTOUTCOMENAME})
            ' The model takes the rows as returned by the data layer. Any filtering or ordering
            ' here has to happen in the query, not in the column list.
            Dim model As New CSVExportModel With {.OutputFilename = filename, .DataSource = getDataResult.Data, .Columns = columns}

            Dim helper As New CSVExportHelper.CSVExportHelper(model)
            ' If openFileInExcel is set, the helper opens the file once it is written. A False
            ' return means the export failed, and helper.ErrorMessage holds the reason.
            Dim result = helper.ExportCSVFile(openFileInExcel)

            ' The helper's message is placed after two line breaks so it appears below the
            ' report-level heading.
            If result = False Then Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Breakdown Report:{vbCrLf}{vbCrLf}{helper.ErrorMessage}", Nothing, False, Nothing, Nothing)

            ' On success the full path of the written file goes in the second argument, and the
            ' error argument stays Nothing.
            Return New JobHelperResult(Nothing, helper.FileFullName, False, Nothing, Nothing)
        End Function

    End Class
End Namespace
