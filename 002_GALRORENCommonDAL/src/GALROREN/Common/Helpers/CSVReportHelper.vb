' Builds CSV reports for clients, operatives, assets, movements and client invoices. Each Shared
' function first may look up a row (client, asset type, config or invoice) to build the output
' file name. It then fetches a listing through a data-layer Get call and returns early if the call
' fails or the table is empty. Next it describes the columns in a CSVExportModel and hands that
' model to CSVExportHelper, whose ExportCSVFile does the writing. Results go back as
' JobHelperResult values holding an error message, the written file's full path, or neither when
' there was nothing to export; no exception is caught here. The functions share no state, and
' three of them choose between two column layouts depending on APSV.AppInstance.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting
Imports GALROREN.Common.DTO
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions.System
Imports GALROREN.Common.DAL.Silos
Imports System.IO
Imports System.Collections.Generic
Imports System.Linq
Imports GALROREN.Common.CustomExtensions
Imports GALROREN.Common.Interface.DataTypes
Imports GALROREN.Common.Resources
Imports GALROREN.Common.Interface
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports APSV

Namespace Global.GALROREN.Common.Helpers
Partial Public Class CSVReportHelper

#Region "Summary Report"
    ''' <summary>
    ''' Produces the client processing summary: one CSV row per row of
    ''' SalesOrderLine_ProcessingSummaryList for the client and date range, in 42 columns. These are
    ''' asset type and model, seven scan-and-sortation counts, photo, stocktake and dispatch counts,
    ''' five counts for each of the five test stages, three completion counts and two destroyed
    ''' counts. The four optional IDs are filters passed unchanged to the listing, and
    ''' openFileInExcel is only forwarded to the export call.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_ProcessingSummary(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                  Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                  Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) _
                                                                  As JobHelperResult
        ' The client row is needed only for the file name, but it is fetched first, so a failed
        ' client lookup stops the export before the summary listing is queried.
        ' consignmentClientID is forwarded as the nullable it arrives as; what Nothing selects is
        ' up to the data layer.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            ' The data layer's ExtendedErrorMessage becomes the result's critical error; no file
            ' path is set and nothing is written.
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If
        ' Only Rows(0) is read. Field(Of String) yields Nothing for a DBNull name, and an
        ' interpolated Nothing renders as empty text, so the file name would then begin with a
        ' space before "Client".
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        ' Both bounds use dd MMM yyyy: two-digit day, abbreviated month name, four-digit year, so
        ' the fifth of a month shows as 05. No format provider is given, so the month name follows
        ' the current culture. Any time of day on dateFrom or dateTo is dropped from the name.
        Dim filename = $"{clientName} Client Processing Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' The listing takes its filters in its own order: the two dates, then asset model, asset
        ' type, client, service contract and service type. This is not the order of this
        ' function's parameters. All five IDs are Int32?, so two swapped arguments still compile;
        ' match each one against the Get signature when editing.
        Dim summaryCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingSummaryList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
        If Not summaryCacheItem.Success Then
            ' A failed listing is reported just like a failed client lookup, with the data layer's
            ' message and no file.
            Return New JobHelperResult(summaryCacheItem.ExtendedErrorMessage)
        End If

        ' An empty listing is not treated as an error. No CSV is written, and the result has a
        ' Nothing critical error and no file path. A caller can tell "nothing to report" apart
        ' from a written file only by the missing path.
        If GeneralHelpers.IsEmpty(summaryCacheItem.Data) Then
            Return New JobHelperResult(criticalErrorMessage:=Nothing)
        End If

        ' The model binds the file name, the listing table as data source, and the column list in
        ' its intended order. Each CSVColumn pairs a header caption with the listing field it
        ' reads. The captions join a stage name and a detail with vbCrLf, e.g. "Visual Test" and
        ' "Passed With Repair", so each header text spans two lines. None of these 42 columns sets
        ' Format or IsBoolean, so every count is left to the helper's default rendering.
        Dim csv = New CSVExportModel With {
            .OutputFilename = filename,
            .DataSource = summaryCacheItem.Data,
            .Columns = New List(Of CSVColumn) From {
                New CSVColumn With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.ASSETTYPENAME},
                New CSVColumn With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.ASSETMODELNAME},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Caps Applied", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALNOOFCAPS},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Reverse Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALREVERSEREPAIRCOUNT},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Cleaned At Check In", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANATCHECKINCOUNT},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Non-Separation Repair At Check In", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALREPAIRATCHECKINCOUNT},
                New CSVColumn With {.Caption = "Scan & Sortation Expected" & vbCrLf & "or Additional Assets", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALALLCHECKEDINEXCEPTFOREIGNASSET},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Foreign Assets", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALORIGINALFOREIGNASSETCOUNT},
                New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Total Assets", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCHECKEDINASSETCOUNT},
                New CSVColumn With {.Caption = "Asset Check In" & vbCrLf & "Photo Taken", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCHECKINPHOTOCOUNT},
                New CSVColumn With {.Caption = "Stocktake" & vbCrLf & "Assets", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALSTOCKTAKEASSETCOUNT},
                New CSVColumn With {.Caption = "Dispatch" & vbCrLf & "Picks", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALDISPATCHPICKCOUNT},
                New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Passed Without Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTPASSCOUNT},
                New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Passed With Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTPASSAFTERREPAIRCOUNT},
                New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Non-Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTFAILCOUNT},
                New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTCRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Processed", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALVISUALTESTCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Passed Without Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTPASSCOUNT},
                New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Passed With Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTPASSAFTERREPAIRCOUNT},
                New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Non-Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTFAILCOUNT},
                New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTCRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Processed", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALFUNCTIONALTESTCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Passed Without Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTPASSCOUNT},
                New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Passed With Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTPASSAFTERREPAIRCOUNT},
                New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Non-Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTFAILCOUNT},
                New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTCRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Processed", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALLOADTESTCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Passed Without Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTPASSCOUNT},
                New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Passed With Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTPASSAFTERREPAIRCOUNT},
                New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Non-Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTFAILCOUNT},
                New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTCRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Processed", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALCLEANINGCHECKTESTCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Packing" & vbCrLf & "Passed Without Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTPASSCOUNT},
                New CSVColumn With {.Caption = "Packing" & vbCrLf & "Passed With Repair", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTPASSAFTERREPAIRCOUNT},
                New CSVColumn With {.Caption = "Packing" & vbCrLf & "Non-Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTFAILCOUNT},
                New CSVColumn With {.Caption = "Packing" & vbCrLf & "Critical Failure", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTCRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Packing" & vbCrLf & "Processed", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALPACKINGTESTCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Completed Processing" & vbCrLf & "Without Critical Fail", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.PROCESSINGCOMPLETECOUNT},
                New CSVColumn With {.Caption = "Completed Processing Without Critical" & vbCrLf & "Fail No of Pallets Not Dispatched", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.PROCESSINGCOMPLETESTOCKLOCATIONCOUNT},
                New CSVColumn With {.Caption = "Completed Processing" & vbCrLf & "With Critical Fail", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.CRITICALFAILCOUNT},
                New CSVColumn With {.Caption = "Destroyed" & vbCrLf & "(Non-Foreign Assets)", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALDESTROYEDNONFOREIGNASSETCOUNT},
                New CSVColumn With {.Caption = "Destroyed" & vbCrLf & "(Foreign Assets)", .FieldName = Silos.SalesOrderLine_ProcessingSummaryList.Fields.TOTALDESTROYEDFOREIGNASSETCOUNT}
                }
            }

        ' Create CSV helper.
        Dim csvHelper As New CSVExportHelper.CSVExportHelper(csv)

        ' ExportCSVFile writes the file from the model and reports the outcome as a Boolean. On
        ' False, the helper's ErrorMessage holds the reason. openFileInExcel is forwarded
        ' untouched and has no other effect in this function.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            ' The heading names the report, then two vbCrLf leave a blank line before the helper's
            ' own message. The caller sees "An error occurred while exporting the Client
            ' Processing Report:", an empty line, then the detail.
            Dim errorMessage = $"An error occurred while exporting the Client Processing Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        ' FileFullName is read only after ExportCSVFile returned True. It goes back as the second
        ' argument, with the critical error set explicitly to Nothing.
        Return New JobHelperResult(criticalErrorMessage:=Nothing, csvHelper.FileFullName)
    End Function

    ''' <summary>
    ''' Writes the per-asset scan-and-sortation breakdown for one client and date range: one CSV row
    ''' per row of SalesOrderLine_ProcessingCheckedInList. Each row has current location, service,
    ''' check-in status, transport and reverse-repair details. The sequence matches the processing
    ''' summary (client name lookup, listing, failure and empty checks, model, export); only the
    ''' listing, file name, columns and error heading differ.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_CheckedInBreakdown(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                    Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                    Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) _
                                                                    As JobHelperResult
        ' The client lookup gates everything after it. If it fails, its message is returned and
        ' the check-in listing is never queried.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If
        ' The client name comes from Rows(0). As in the summary, a DBNull name leaves that part of
        ' the file name empty.
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        ' For a client named N, the name reads "N Client Scan & Sortation Breakdown Report (" then
        ' the two dd MMM yyyy bounds and ").csv". The ampersand is part of the file name exactly
        ' as written.
        Dim filename = $"{clientName} Client Scan & Sortation Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' Filters go to this listing in the same order as the summary's: the two dates, then
        ' model, type, client, contract and service type. They do not follow the parameter order
        ' of this function.
        Dim checkedInCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingCheckedInList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)

        ' A failed listing returns its extended message, and no model or helper is created.
        If Not checkedInCacheItem.Success Then
            Return New JobHelperResult(checkedInCacheItem.ExtendedErrorMessage)
        End If

        ' No rows means no file: the result carries neither a critical error nor a path.
        If GeneralHelpers.IsEmpty(checkedInCacheItem.Data) Then
            Return New JobHelperResult(criticalErrorMessage:=Nothing)
        End If

        ' The 19 columns start with the serial number and the current location split into handling
        ' unit, stock cage and layer. Three columns set a Format: the check-in and arrival dates
        ' use Constants.Format.Date, and ISCHARGEABLE is IsBoolean with YesNull so the helper
        ' renders the flag through that format. The two "at check in" columns read ...YNANSWERNAME
        ' text fields, so they need no boolean handling.
        Dim csv = New CSVExportModel With {
            .OutputFilename = filename,
            .DataSource = checkedInCacheItem.Data,
            .Columns = New List(Of CSVColumn) From {
                New CSVColumn With {.Caption = "Serial No", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ASSETSERIALNO},
                New CSVColumn With {.Caption = "Current" & vbCrLf & "Handling Unit", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.HANDLINGUNITSTOCKLOCATIONNAME},
                New CSVColumn With {.Caption = "Stock Cage" & vbCrLf & "Ref", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.STOCKCAGESTOCKLOCATIONNAME},
                New CSVColumn With {.Caption = "Layer", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.STOCKLAYERSTOCKLOCATIONNAME},
                New CSVColumn With {.Caption = "Service" & vbCrLf & "Type", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.SERVICETYPENAME},
                New CSVColumn With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.SERVICECONTRACTNAME},
                New CSVColumn With {.Caption = "Check In" & vbCrLf & "Status", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ASSETMATCHTYPENAME},
                New CSVColumn With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ASSETTYPENAME},
                New CSVColumn With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ASSETMODELNAME},
                New CSVColumn With {.Caption = "Consignment" & vbCrLf & "Order No", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.SALESORDERNO},
                New CSVColumn With {.Caption = "Check In" & vbCrLf & "Date", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.CHECKEDINDATE, .Format = Constants.Format.Date},
                New CSVColumn With {.Caption = "Consignment" & vbCrLf & "Arrival Date", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ACTUALDELIVERYDATETIME, .Format = Constants.Format.Date},
                New CSVColumn With {.Caption = "Transport" & vbCrLf & "Chargeable?", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ISCHARGEABLE, .IsBoolean = True, .Format = Constants.Format.YesNull},
                New CSVColumn With {.Caption = "No Of Caps" & vbCrLf & "Replaced", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.NOOFCAPS},
                New CSVColumn With {.Caption = "Reverse Repair" & vbCrLf & "Parent Asset", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.REVERSEREPAIRPARENTASSETSERIALNO},
                New CSVColumn With {.Caption = "Reverse Repair" & vbCrLf & "Child Asset", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.REVERSEREPAIRCHILDASSETSERIALNO},
                New CSVColumn With {.Caption = "Cleaned At" & vbCrLf & "Check In", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.CLEANATCHECKINYNANSWERNAME},
                New CSVColumn With {.Caption = "Non-Separation Repair At" & vbCrLf & "Check In", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.REPAIRATCHECKINYNANSWERNAME},
                New CSVColumn With {.Caption = "Current Summary" & vbCrLf & "Report Category", .FieldName = Silos.SalesOrderLine_ProcessingCheckedInList.Fields.ASSETREPORTSTATUSNAME}
            }
        }

        ' Create CSV helper.
        Dim csvHelper As New CSVExportHelper.CSVExportHelper(csv)

        ' On False, only ErrorMessage is used; FileFullName is not read in the failure path.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            ' Same message shape as the summary: report heading, blank line, then the helper's
            ' detail text.
            Dim errorMessage = $"An error occurred while exporting the Client Scan & Sortation Breakdown Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        ' Success returns the written file's full path with no critical error.
        Return New JobHelperResult(criticalErrorMessage:=Nothing, csvHelper.FileFullName)
    End Function

    ''' <summary>
    ''' Writes one row per check-in photo record for the client and date range, read from
    ''' SalesOrderLine_ProcessingCheckInPhotoList. Each row has asset, service and consignment
    ''' identifiers and the date the photo was taken. The structure matches the other client
    ''' breakdowns: client lookup, listing, failure and empty checks, an eight-column model, export.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_CheckInPhotoBreakdown(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                      Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                      Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) As JobHelperResult
        ' The client is looked up first only to name the file; a failure here stops the export
        ' before the photo listing is read.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If

        ' The client name is read from the first row of the lookup, as in the other client
        ' reports.
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        ' The file name joins the client name, "Client Check In Photo Breakdown Report", and the
        ' bracketed dd MMM yyyy range.
        Dim filename = $"{clientName} Client Check In Photo Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' Filter order for this listing is the same as for the other breakdowns: dates, model,
        ' type, client, contract, service type.
        Dim checkInPhotoCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
        If Not checkInPhotoCacheItem.Success Then
            Return New JobHelperResult(checkInPhotoCacheItem.ExtendedErrorMessage)
        End If

        ' An empty photo listing returns a result with no error and no path, and nothing is
        ' written.
        If GeneralHelpers.IsEmpty(checkInPhotoCacheItem.Data) Then
            Return New JobHelperResult(criticalErrorMessage:=Nothing)
        End If

        ' Only the last column is formatted: CHECKINPHOTODATE uses Constants.Format.Date. The
        ' other seven are plain text fields written with the helper's defaults, including the
        ' check-in status name.
        Dim csv = New CSVExportModel With {
            .OutputFilename = filename,
            .DataSource = checkInPhotoCacheItem.Data,
            .Columns = New List(Of CSVColumn) From {
                New CSVColumn With {.Caption = "Serial No", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.ASSETSERIALNO},
                New CSVColumn With {.Caption = "Service" & vbCrLf & "Type", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.SERVICETYPENAME},
                New CSVColumn With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.SERVICECONTRACTNAME},
                New CSVColumn With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.ASSETTYPENAME},
                New CSVColumn With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.ASSETMODELNAME},
                New CSVColumn With {.Caption = "Consignment" & vbCrLf & "Order No", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.SALESORDERNO},
                New CSVColumn With {.Caption = "Check In" & vbCrLf & "Status", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.ASSETMATCHTYPENAME},
                New CSVColumn With {.Caption = "Check-In" & vbCrLf & "Photo Taken", .FieldName = Silos.SalesOrderLine_ProcessingCheckInPhotoList.Fields.CHECKINPHOTODATE, .Format = Constants.Format.Date}
                }
            }

        ' Create CSV helper.
        Dim csvHelper As New CSVExportHelper.CSVExportHelper(csv)

        ' ExportCSVFile signals failure by returning False; the helper's ErrorMessage then
        ' explains why.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            ' The heading names the Check In Photo Breakdown Report, and a blank line separates it
            ' from the helper's text.
            Dim errorMessage = $"An error occurred while exporting the Client Check In Photo Breakdown Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        ' Success returns the written file's path and a Nothing critical error.
        Return New JobHelperResult(criticalErrorMessage:=Nothing, csvHelper.FileFullName)
    End Function
#End Region


        ''' <summary>
        ''' Writes the stock cage re-sort breakdown: one row per row of
        ''' SalesOrderLine_ProcessingStocktakeAssetList for the client and date range. The file name
        ''' and error heading both call it the Client Stocktake Assets Breakdown Report. Results use
        ''' the five-argument JobHelperResult form: message or Nothing, path or Nothing, False,
        ''' Nothing, Nothing.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_StockCageReSortBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client is looked up through APSV.DataLayer and typed explicitly as CacheItem. A
            ' failure returns before the stocktake listing is read.
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                ' The failure result puts the extended message first and Nothing in the path slot.
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' The client name from the first row is used only in the file name.
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' Same bracketed dd MMM yyyy range pattern as the other client breakdowns, with
            ' "Client Stocktake Assets Breakdown Report" before it.
            Dim exportFilename As String = $"{clientName} Client Stocktake Assets Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Filter order: dates, model, type, client, contract, service type. This differs from
            ' the parameter order, and all five IDs are Integer?.
            Dim SalesOrderLine_ProcessingStocktakeAssetListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not SalesOrderLine_ProcessingStocktakeAssetListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingStocktakeAssetListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' An empty listing gives critical error Nothing and path Nothing, and no file is
            ' written.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingStocktakeAssetListCacheItem.Data) Then
                Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' Eight columns; only STOCKCAGERESORTDATE has a Format (Date). The captions use
            ' vbNewLine, which in Visual Basic is the same carriage return and line feed pair as
            ' the vbCrLf used by other methods, so the headers come out alike.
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
            ' The finished model is the helper's only input.
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            ' openFileInExcel is forwarded. False from ExportCSVFile leads to the error result
            ' built from ErrorMessage.
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' String.Format fills {0} with the fixed prefix, {1} and {2} with vbNewLine, and
                ' {3} with the helper message. The text is the same as the interpolated form
                ' elsewhere: "An error occurred while exporting the Client Stocktake Assets
                ' Breakdown Report:", a blank line, then the detail.
                Return New JobHelperResult(String.Format("{0} exporting the Client Stocktake Assets Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' Success: Nothing as the critical error and the written file's full path in the
            ' second slot.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes the per-asset processing breakdown from SalesOrderLine_ProcessingList for the
        ''' client and date range, in 46 columns. The first 19 give in-stock location, service,
        ''' consignment, dispatch, transfer, destruction and completion details. Then come five
        ''' flags for each of the five test stages, a completion flag and the report category. The
        ''' stages appear in the same order as in the processing summary, so the two reports line up
        ''' stage by stage.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_ProcessingBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client lookup comes first and gates the rest of the export.
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' The client name from the first row is used for the file name.
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' The result is "<client> Client Processing Breakdown Report (<from> - <to>).csv",
            ' with both dates in dd MMM yyyy.
            Dim exportFilename As String = $"{clientName} Client Processing Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Filter order: dates, model, type, client, contract, service type; keep it when
            ' adding or moving arguments.
            Dim SalesOrderLine_ProcessingListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not SalesOrderLine_ProcessingListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' No rows: a result without error or path, and no file.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingListCacheItem.Data) Then
                Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' Three dates use Format.Date: dispatch, destroyed and processing complete. Each stage
            ' flag is IsBoolean with a format chosen by meaning: the two pass columns use
            ' PassNull, the two failure columns use FailNull, and "Processed" and the final
            ' completion column use YesNull. A new stage flag should follow the same mapping so
            ' its cells render like its neighbours.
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
            ' The finished model is the helper's only input.
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            ' False from ExportCSVFile leads to the error result; FileFullName is left unread.
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' String.Format builds "An error occurred while exporting the Client Processing
                ' Breakdown Report:", then two vbNewLine, then the helper's message.
                Return New JobHelperResult(String.Format("{0} exporting the Client Processing Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' Success: no critical error, and the file's full path as the second argument.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes the foreign asset decision breakdown from
        ''' SalesOrderLine_ProcessingForeignAssetDecisionList for the client and date range, one row
        ''' per listing row. Its 11 columns hold current location, service, check-in status, asset,
        ''' consignment and the decision date. Same lookup, listing, empty check and export sequence
        ''' as the other breakdowns, with the five-argument result form.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_ForeignAssetDecisionBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client lookup gates the rest; its failure message is returned and the listing is
            ' not read.
            Dim clientCacheItem As CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientCacheItem.Success Then
                Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' The client name is read from the first row of the lookup.
            Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
            ' The file name carries "Client Foreign Asset Decision Breakdown Report" between the
            ' client name and the bracketed range.
            Dim exportFilename As String = $"{clientName} Client Foreign Asset Decision Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Filter order: dates, model, type, client, contract, service type.
            Dim SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem As CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.Success Then
                Return New JobHelperResult(SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            End If
            ' An empty decision listing returns no error and no path.
            If GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingForeignAssetDecisionListCacheItem.Data) Then
                Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
            End If

            ' Location is a single column here: STOCKLAYERSTOCKLOCATIONFULLNAME holds the cage
            ' reference and layer together. The checked-in breakdown splits these into separate
            ' Stock Cage and Layer columns instead. Only FOREIGNASSETDECISIONDATETIME has a Format
            ' (Date), so the time part is not written.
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
            ' The model is passed whole to the helper.
            Dim exportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The helper's Boolean decides between the error and success results.
            If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                ' Same String.Format shape as the other breakdowns, naming the Client Foreign
                ' Asset Decision Breakdown Report.
                Return New JobHelperResult(String.Format("{0} exporting the Client Foreign Asset Decision Breakdown Report:{1}{2}{3}",
                                                         "An error occurred while",
                                                         vbNewLine,
                                                         vbNewLine,
                                                         exportHelper.ErrorMessage), Nothing, False, Nothing, Nothing)
            End If
            ' Success returns the written file's full path.
            Return New JobHelperResult(Nothing, exportHelper.FileFullName, False, Nothing, Nothing)
        End Function



#Region "Exports"

        ''' <summary>
        ''' Writes the destruction breakdown for the client and date range from
        ''' SalesOrderLine_ProcessingDestructionList. Its ten columns hold service, a foreign-asset
        ''' flag, asset, consignment, destroyed date and certificate number. It uses single-line
        ''' If...Then Return and the short JobHelperResult overloads, but the steps come in the same
        ''' order as in the other breakdowns.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_DestructionBreakdown(consignmentClientID As Integer?, dateFrom As Date, dateTo As Date, Optional serviceTypeID As Integer? = Nothing, Optional serviceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional openFileInExcel As Boolean = False) As Structures.JobHelperResult

            ' The client lookup gates the rest. On failure the extended message is the only
            ' argument of the result.
            Dim clientResult As DAL.Framework.CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientResult.Success Then Return New Structures.JobHelperResult(clientResult.ExtendedErrorMessage)

            ' The client name is read from the first row and used only in the file name.
            Dim clientName As String = clientResult.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)

            ' The file name is "<client> Client Destruction Breakdown Report (<from> - <to>).csv"
            ' in dd MMM yyyy.
            Dim outputFilename As String = $"{clientName} Client Destruction Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            ' Filter order: dates, model, type, client, contract, service type. The error is
            ' passed by name as criticalErrorMessage. The calls with
            ' (criticalErrorMessage:=Nothing, path) show that this parameter is first, so the
            ' positional form above fills the same slot.
            Dim dataResult As DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
            If Not dataResult.Success Then Return New Structures.JobHelperResult(criticalErrorMessage:=dataResult.ExtendedErrorMessage)
            ' An empty listing returns a JobHelperResult built with no arguments, and nothing is
            ' written.
            If GeneralHelpers.IsEmpty(dataResult.Data) Then Return New Structures.JobHelperResult

            ' ISFOREIGNASSET is IsBoolean with YesNull and DESTROYEDDATE uses Format.Date; the
            ' other eight columns are written as stored. The columns are given to the List
            ' constructor as an array, which has the same effect as the From initialiser used
            ' elsewhere.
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
            ' The helper takes the finished model; ExportCSVFile on the next line does the write.
            Dim export As New CSVExportHelper.CSVExportHelper(exportModel)
            ' On failure, the interpolation inserts the fixed prefix as a literal. This gives the
            ' same heading, blank line and helper message as the other methods, naming the Client
            ' Destruction Breakdown Report.
            If Not export.ExportCSVFile(openFileInExcel) Then Return New Structures.JobHelperResult($"{ "An error occurred while" } exporting the Client Destruction Breakdown Report:{ vbCrLf }{ vbCrLf }{ export.ErrorMessage }")

            ' Only information is supplied, by name, and it carries the written file's full path.
            Return New Structures.JobHelperResult(information:=export.FileFullName)

        End Function

        ''' <summary>
        ''' Writes the client asset summary from SalesOrderLine_Summary_ReportList: 36 columns of
        ''' counts and percentages per asset type and model. The counts are grouped by arrival,
        ''' check-in, WIP, transfer, return to other party, scrap, return to manufacturer,
        ''' refurbishment and storage. Unlike the processing reports, every filter is optional,
        ''' including separate check-in and delivery date ranges and a sales order. isAbbreviated
        ''' changes only the file name here; the column list is the same either way.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_AssetSummary(consignmentClientID As Integer?, Optional filterSalesOrderID As Integer? = Nothing, Optional filterServiceTypeID As Integer? = Nothing, Optional filterServiceContractID As Integer? = Nothing, Optional assetTypeID As Integer? = Nothing, Optional assetModelID As Integer? = Nothing, Optional checkedInDateFrom As Date? = Nothing, Optional checkedInDateTo As Date? = Nothing, Optional actualDeliveryDateFrom As Date? = Nothing, Optional actualDeliveryDateTo As Date? = Nothing, Optional isAbbreviated As Boolean = False, Optional openFileInExcel As Boolean = False) As Structures.JobHelperResult

            ' The client lookup comes first and is used only for the file name.
            Dim clientResult As DAL.Framework.CacheItem = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not clientResult.Success Then Return New Structures.JobHelperResult(clientResult.ExtendedErrorMessage)

            ' The client name is read from the first row of the lookup.
            Dim clientName As String = clientResult.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)

            ' With isAbbreviated True, the name is "<client> Client Abbreviated Summary Report -
            ' <checkedInDateTo>.csv"; with False it is "<client> Client Summary Report -
            ' <APSV.SysDate>.csv", both dd MMM yyyy. So the date in the name comes from the
            ' check-in upper bound only in the abbreviated case.
            Dim outputFilename As String = $"{clientName} {If(isAbbreviated, "Client Abbreviated Summary Report", "Client Summary Report")} - {If(isAbbreviated, checkedInDateTo, APSV.SysDate):dd MMM yyyy}.csv"

            ' This listing takes model and type first, then client, the delivery range, the
            ' check-in range, sales order, contract and service type. The four date filters are
            ' adjacent Date? arguments, so a swapped pair compiles without warning and silently
            ' changes the selection.
            Dim dataResult As DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLine_Summary_ReportList.Get(assetModelID, assetTypeID, consignmentClientID, actualDeliveryDateFrom, actualDeliveryDateTo, checkedInDateFrom, checkedInDateTo, filterSalesOrderID, filterServiceContractID, filterServiceTypeID)
            If Not dataResult.Success Then Return New Structures.JobHelperResult(criticalErrorMessage:=dataResult.ExtendedErrorMessage)
            ' No summary rows: no file, and a result built with no arguments.
            If GeneralHelpers.IsEmpty(dataResult.Data) Then Return New Structures.JobHelperResult

            ' Nine of the 36 columns are percentages formatted with Percentage2DP; every count
            ' column is unformatted. Most groups end with a count total and a "(%)" column, and
            ' two groups also count outstanding stock cages. The list closes with the overall
            ' Total and the two storage counts.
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
            ' The helper writes the file from the finished model.
            Dim export As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading says "Client Summary Report" for both abbreviated and full runs,
            ' whatever the file name says.
            If Not export.ExportCSVFile(openFileInExcel) Then Return New Structures.JobHelperResult($"{ "An error occurred while" } exporting the Client Summary Report:{ vbCrLf }{ vbCrLf }{ export.ErrorMessage }")

            ' Success returns the path by name as information.
            Return New Structures.JobHelperResult(information:=export.FileFullName)

        End Function

#End Region



        ''' <summary>
        ''' Writes the per-asset breakdown from SalesOrderLine_ReportList for one client, with
        ''' optional sales order, service, asset and date-range filters. isAbbreviated selects both
        ''' the file name and a smaller column set: the full report has 63 columns, and the
        ''' abbreviated one keeps 25 of them in the same relative order. Parameters declared as
        ''' name? As Integer mean the same as Integer?.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_AssetBreakdown(ByVal consignmentClientID As Integer?, Optional ByVal salesOrderID? As Integer = Nothing, Optional ByVal serviceTypeID? As Integer = Nothing, Optional ByVal serviceContractID? As Integer = Nothing, Optional ByVal assetTypeID? As Integer = Nothing, Optional ByVal assetModelID? As Integer = Nothing, Optional ByVal checkedInDateFrom? As Date = Nothing, Optional ByVal checkedInDateTo? As Date = Nothing, Optional ByVal actualDeliveryDateFrom? As Date = Nothing, Optional ByVal actualDeliveryDateTo? As Date = Nothing, Optional ByVal isAbbreviated As Boolean = False, Optional ByVal openFileInExcel As Boolean = False) As JobHelperResult
            ' The client lookup gates the rest; failure returns the five-argument error result.
            Dim client = APSV.DataLayer.Client.Get(consignmentClientID)
            If Not client.Success Then Return New JobHelperResult(client.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' The client name from the first row is used only for the file name.
            Dim clientName = client.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            ' Abbreviated: "<client> Client Abbreviated Breakdown Report - <checkedInDateTo>.csv".
            ' Full: "<client> Asset Breakdown Report - <APSV.SysDate>.csv". Both use dd MMM yyyy.
            ' The full name has no "Client" word, unlike the summary's file name.
            Dim filename As String = $"{clientName} {If(isAbbreviated, "Client Abbreviated Breakdown Report", "Asset Breakdown Report")} - {If(isAbbreviated, checkedInDateTo, APSV.SysDate):dd MMM yyyy}.csv"

            ' This listing puts the client first, then sales order, model, type, contract, the
            ' delivery range, the check-in range and service type. That matches neither this
            ' signature nor the summary listing's order, so check positions when editing.
            Dim getDataResult = APSV.DataLayer.SalesOrderLine_ReportList.Get(consignmentClientID, salesOrderID, assetModelID, assetTypeID, serviceContractID, actualDeliveryDateFrom, actualDeliveryDateTo, checkedInDateFrom, checkedInDateTo, serviceTypeID)
            If Not getDataResult.Success Then Return New JobHelperResult(getDataResult.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' IsEmpty is called as an extension on Data instead of through GeneralHelpers. An
            ' empty table returns a result with no error and no path.
            If getDataResult.Data.IsEmpty Then Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

            ' The list is built with Add calls because some columns depend on isAbbreviated. The
            ' order of the Add calls is the column order, so a guarded column keeps its place
            ' between its neighbours. Count: 25 unconditional Adds plus 38 guarded by If Not
            ' isAbbreviated gives 63 columns in the full report and 25 when abbreviated.
            Dim columns As New List(Of CSVColumn)
            columns.Add(New CSVColumn With {.Caption = "Serial No", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETSERIALNO})
            columns.Add(New CSVColumn With {.Caption = "Service" + vbCrLf + "Type", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SERVICETYPENAME})
            columns.Add(New CSVColumn With {.Caption = "Service" + vbCrLf + "Contract", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SERVICECONTRACTNAME})
            columns.Add(New CSVColumn With {.Caption = "Asset" + vbCrLf + "Type", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETTYPENAME})
            columns.Add(New CSVColumn With {.Caption = "Model", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETMODELNAME})
            columns.Add(New CSVColumn With {.Caption = "Manufacturer", .FieldName = Silos.SalesOrderLine_ReportList.Fields.MANUFACTURERNAME})
            ' The consignment order number exists only in the full report. The abbreviated file
            ' runs from Serial No through Manufacturer straight into the arrival and check-in
            ' dates.
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "Consignment" + vbCrLf + "Order No", .FieldName = Silos.SalesOrderLine_ReportList.Fields.SALESORDERNO})
            End If
            ' Arrival and check-in dates are kept in both variants and formatted with Format.Date.
            columns.Add(New CSVColumn With {.Caption = "Consignment" + vbCrLf + "Arrival Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ACTUALDELIVERYDATE, .Format = Constants.Format.Date})
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CHECKEDINDATE, .Format = Constants.Format.Date})
            ' The caps count is a full-report column; the abbreviated file goes from check-in date
            ' straight to check-in status.
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "No Of Caps" + vbCrLf + "Replaced", .FieldName = Silos.SalesOrderLine_ReportList.Fields.NOOFCAPS})
            End If
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Status", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETMATCHTYPENAME})
            ' HASCHECKINPHOTO is rendered with YesNo, unlike the stage flags below, which use
            ' PassNull, FailNull or YesNull.
            columns.Add(New CSVColumn With {.Caption = "Check In" + vbCrLf + "Photo?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASCHECKINPHOTO, .IsBoolean = True, .Format = Constants.Format.YesNo})
            columns.Add(New CSVColumn With {.Caption = "Current" + vbCrLf + "Asset Status", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETSTATUSNAME})
            columns.Add(New CSVColumn With {.Caption = "Last" + vbCrLf + "Processed Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.LASTPROCESSEDDATE, .Format = Constants.Format.Date})
            columns.Add(New CSVColumn With {.Caption = "Processing" + vbCrLf + "Complete Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.COMPOSITEPROCESSINGCOMPLETEDATE, .Format = Constants.Format.Date})
            ' The 26 guarded Adds from here to the completion flag form the stage block. Each
            ' stage has five flags (pass, pass with repair, non-critical fail, critical fail,
            ' processed) for visual, functional, load, cleaning and packing, followed by the
            ' completion flag. Each Add has its own If; putting them all in one block would give
            ' the same output.
            If Not isAbbreviated Then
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
                columns.Add(New CSVColumn With {.Caption = "Completed Processing" + vbCrLf + "Without Critical Fail?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.HASPROCESSINGCOMPLETE, .IsBoolean = True, .Format = Constants.Format.YesNull})
            End If
            ' The critical failure category and notes, and the five in-stock location columns
            ' after them, appear in both variants.
            columns.Add(New CSVColumn With {.Caption = "Critical" + vbCrLf + "Failure Category", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CRITICALFAILURECATEGORYNAME})
            columns.Add(New CSVColumn With {.Caption = "Critical" + vbCrLf + "Failure Notes", .FieldName = Silos.SalesOrderLine_ReportList.Fields.CRITICALFAILSERVICEITEMNOTES})
            columns.Add(New CSVColumn With {.Caption = "Location", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Warehouse" + vbCrLf + "Stock Location", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Handling" + vbCrLf + "Unit", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME})
            columns.Add(New CSVColumn With {.Caption = "Stock Cage" + vbCrLf + "Ref", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKCAGESTOCKLOCATIONNAME})
            ' This "Layer" is the in-stock layer. In the full report the dispatch layer further
            ' down has the same caption, so only column position tells the two apart.
            columns.Add(New CSVColumn With {.Caption = "Layer", .FieldName = Silos.SalesOrderLine_ReportList.Fields.INSTOCKSTOCKLAYERSTOCKLOCATIONNAME})
            ' The dispatch date stays in both variants. Order number, destination client and
            ' address, pallet and layer follow only in the full report.
            columns.Add(New CSVColumn With {.Caption = "Dispatch" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DISPATCHEDDATE, .Format = Constants.Format.Date})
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
            ' The originator is kept in both variants; the three transfer columns after it are
            ' full-report only.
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
            ' The destruction date appears in both variants. The two storage flags after it,
            ' rendered YesNo, are full-report only.
            columns.Add(New CSVColumn With {.Caption = "Destruction" + vbCrLf + "Date", .FieldName = Silos.SalesOrderLine_ReportList.Fields.DESTROYEDDATE, .Format = Constants.Format.Date})
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "In" + vbCrLf + "Storage?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISINSTORAGE, .IsBoolean = True, .Format = Constants.Format.YesNo})
            End If
            If Not isAbbreviated Then
                columns.Add(New CSVColumn With {.Caption = "In Stock and" + vbCrLf + "Not In Storage?", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ISALLINSTOCKANDNOTINSTORAGE, .IsBoolean = True, .Format = Constants.Format.YesNo})
            End If
            ' Report category and outcome close both variants, so the last two columns are the
            ' same whichever layout is chosen.
            columns.Add(New CSVColumn With {.Caption = "Report Category", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETREPORTSTATUSNAME})
            columns.Add(New CSVColumn With {.Caption = "Outcome", .FieldName = Silos.SalesOrderLine_ReportList.Fields.ASSETREPORTOUTCOMENAME})
            ' The model takes the built list as Columns and the listing table as data source.
            Dim model As New CSVExportModel With {.OutputFilename = filename, .DataSource = getDataResult.Data, .Columns = columns}

            Dim helper As New CSVExportHelper.CSVExportHelper(model)
            ' The Boolean from ExportCSVFile is kept in result and tested on the next statement.
            Dim result = helper.ExportCSVFile(openFileInExcel)

            ' The heading says "Asset Breakdown Report" for both variants.
            If result = False Then Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Breakdown Report:{vbCrLf}{vbCrLf}{helper.ErrorMessage}", Nothing, False, Nothing, Nothing)

            ' Success returns the path, with Nothing as the critical error.
            Return New JobHelperResult(Nothing, helper.FileFullName, False, Nothing, Nothing)
        End Function



#Region " Sales Order Line Reports "

        ''' <summary>
        ''' Writes operative activity totals from SalesOrderLine_OperativeSummaryTotalList for a
        ''' date range, filtered by client, user, user role, service contract, asset type and model.
        ''' No client lookup is made, so the file name carries only the range. The column layout
        ''' depends on APSV.AppInstance: 14 columns on the GALROREN instance, 8 on any other.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_OperativeSummaryTotal( _
                        ByVal consignmentClientID As Integer?, _
                        ByVal dateFrom As Date, _
                        ByVal dateTo As Date, _
                        ByVal processedByUID As Integer?, _
                        ByVal userRoleID As Integer?, _
                        ByVal serviceContractID As Integer?, _
                        ByVal assetTypeID As Integer?, _
                        ByVal assetModelID As Integer?, _
                        Optional ByVal openFileInExcel As Boolean = False) As Structures.JobHelperResult

            ' The file name is "Operative Activity Summary Report (<from> - <to>).csv" in dd MMM
            ' yyyy. It has no client name, even when consignmentClientID is given.
            Dim fileName = $"Operative Activity Summary Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"
            ' Listing order: dates, model, type, client, user (processedByUID), contract, user
            ' role. This listing has no service type filter.
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.Get( _
                                        dateFrom, dateTo, assetModelID, assetTypeID, _
                                        consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' Failure and empty results are handled in one If...ElseIf. Both return the
            ' three-argument JobHelperResult form with no path.
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, False)

            ElseIf IsEmpty(result.Data) Then
                ' IsEmpty is reached only after the listing succeeded, so Data is not examined for
                ' a failed call.
                Return New Structures.JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False)
            End If

            Dim csvModel As CSVExportModel
            Dim exportHelper As CSVExportHelper.CSVExportHelper

            ' Only the GALROREN instance gets the test-stage and Destroyed columns. Every other
            ' instance stops at Dispatch Pick Assets. The first eight columns are identical and in
            ' the same order in both branches, so an edit to one must be repeated in the other.
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.GALROREN Then
                ' Only PROCESSEDDATE is formatted (Date); every count uses the helper's default.
                ' The Cleaning column reads PAINTCHECKCOUNT: the field keeps that name while the
                ' caption says Cleaning. The count is 8 shared columns plus 6, giving 14.
                csvModel = New CSVExportModel With _
                                {
                                    .OutputFilename = fileName,
                                    .DataSource = result.Data,
                                     .Columns = New List(Of CSVColumn)( _
                                        {
                                        New CSVColumn With {.Caption = "User Role", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.USERROLENAME},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "By", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDUSERINITIALS},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "Date", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDDATE, .Format = CSVExportHelper.Constant.Constants.Format.Date},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Total Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.ASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Caps Applied", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.CAPSAPPLIEDCOUNT},
                                        New CSVColumn With {.Caption = "Check In" & vbCrLf & "Photos Taken", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.CHECKINPHOTOCOUNT},
                                        New CSVColumn With {.Caption = "Stocktake" & vbCrLf & "Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.STOCKTAKEASSETCOUNT},
                                        New CSVColumn With {.Caption = "Dispatch" & vbCrLf & "Pick Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.DISPATCHORDERPICK},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.VISUALTESTCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.FUNCTIONALTESTCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.LOADTESTCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PAINTCHECKCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PACKINGCOUNT},
                                        New CSVColumn With {.Caption = "Destroyed", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.DESTROYEDCOUNT}
                                        })
                                    }
                ' Each branch creates its own helper from its own model.
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' On False, the branch returns the error result before reading FileFullName.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    ' The heading names the Operative Activity Summary Report, followed by a blank
                    ' line and the helper text.
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Summary Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' The branch returns here, and the Else branch has its own return, so no code runs
                ' after End If.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)


            Else

                ' Layout for every non-GALROREN instance: the GALROREN columns without the test
                ' stages and Destroyed.
                csvModel = New CSVExportModel With _
                                {
                                    .OutputFilename = fileName,
                                    .DataSource = result.Data,
                                     .Columns = New List(Of CSVColumn)( _
                                        {
                                        New CSVColumn With {.Caption = "User Role", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.USERROLENAME},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "By", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDUSERINITIALS},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "Date", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDDATE, .Format = CSVExportHelper.Constant.Constants.Format.Date},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Total Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.ASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Caps Applied", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.CAPSAPPLIEDCOUNT},
                                        New CSVColumn With {.Caption = "Check In" & vbCrLf & "Photos Taken", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.CHECKINPHOTOCOUNT},
                                        New CSVColumn With {.Caption = "Stocktake" & vbCrLf & "Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.STOCKTAKEASSETCOUNT},
                                        New CSVColumn With {.Caption = "Dispatch" & vbCrLf & "Pick Assets", .FieldName = SalesOrderLine_OperativeSummaryTotalList.Fields.DISPATCHORDERPICK}
                                        })
                                    }
                ' The helper takes the eight-column model built just above.
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' Failure handling matches the GALROREN branch, with the same heading text.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    ' Same heading and blank line as the GALROREN branch.
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Summary Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' Success returns the path in the second slot and False in the third, as in the
                ' other branch.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)

            End If

        End Function

        ''' <summary>
        ''' Writes operative activity detail from SalesOrderLine_OperativeSummarySubTotalList. It
        ''' takes the same filters as the totals export, but each row also carries client, asset
        ''' type, model, service type and contract. On the GALROREN instance each test stage
        ''' contributes five columns instead of one.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_OperativeSummarySubTotal( _
                                ByVal consignmentClientID As Integer?, _
                                ByVal dateFrom As Date, _
                                ByVal dateTo As Date, _
                                ByVal processedByUID As Integer?, _
                                ByVal userRoleID As Integer?, _
                                ByVal serviceContractID As Integer?, _
                                ByVal assetTypeID As Integer?, _
                                ByVal assetModelID As Integer?, _
                                Optional ByVal openFileInExcel As Boolean = False) As Structures.JobHelperResult

            ' The file name is "Operative Activity Detail Report (<from> - <to>).csv" in dd MMM
            ' yyyy, with no client name.
            Dim fileName = $"Operative Activity Detail Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"
            ' Same argument order as the totals listing: dates, model, type, client, user,
            ' contract, role.
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.Get( _
                                        dateFrom, dateTo, assetModelID, assetTypeID, _
                                        consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' A failed listing returns its message in the three-argument form, with no path.
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, False)

            ElseIf IsEmpty(result.Data) Then
                ' An empty listing gives no error and no path.
                Return New Structures.JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False)

            End If

            Dim csvModel As CSVExportModel
            Dim exportHelper As CSVExportHelper.CSVExportHelper

            ' GALROREN gets 41 columns: the 15 shared ones, 25 stage columns (five for each of
            ' five stages) and Destroyed. Every other instance gets only the 15 shared columns.
            ' The shared 15 must stay identical, and in the same order, in both lists.
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.GALROREN Then
                ' The Cleaning captions read the PAINTCHECK... fields, and the last caption,
                ' "Destroyed (Non-Foreign Assets)", reads DESTROYEDCOUNT. Processed Date is the
                ' only formatted column.
                csvModel = New CSVExportModel With _
                                {
                                    .OutputFilename = fileName,
                                    .DataSource = result.Data,
                                     .Columns = New List(Of CSVColumn)( _
                                        {
                                        New CSVColumn With {.Caption = "User Role", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.USERROLENAME},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "By", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDUSERINITIALS},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "Date", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDDATE, .Format = CSVExportHelper.Constant.Constants.Format.Date},
                                        New CSVColumn With {.Caption = "Consignment" & vbCrLf & "Client", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.CONSIGNMENTCLIENTNAME},
                                        New CSVColumn With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETTYPENAME},
                                        New CSVColumn With {.Caption = "Model", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETMODELNAME},
                                        New CSVColumn With {.Caption = "Service" & vbCrLf & "Type", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICETYPENAME},
                                        New CSVColumn With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICECONTRACTNAME},
                                        New CSVColumn With {.Caption = "Scan & Sortation Expected" & vbCrLf & "or Additional Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.EXPECTEDORADDITIONALASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Foreign Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FOREIGNASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Caps Applied", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.NOOFCAPSCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Total Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Check In" & vbCrLf & "Photos Taken", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.CHECKINPHOTOCOUNT},
                                        New CSVColumn With {.Caption = "Stocktake" & vbCrLf & "Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.STOCKTAKEASSETCOUNT},
                                        New CSVColumn With {.Caption = "Dispatch" & vbCrLf & "Pick Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.DISPATCHORDERPICKCOUNT},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Passed Without Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTPASSEDWITHOUTREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Passed With Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTPASSEDWITHREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Non-Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTNONCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Visual Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Passed Without Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTPASSEDWITHOUTREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Passed With Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTPASSEDWITHREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Non-Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTNONCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Functional Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Passed Without Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTPASSEDWITHOUTREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Passed With Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTPASSEDWITHREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Non-Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTNONCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Load/Soundness Test" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Passed Without Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKPASSEDWITHOUTREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Passed With Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKPASSEDWITHREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Non-Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKNONCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Cleaning" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Passed Without Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGPASSEDWITHOUTREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Passed With Repair", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGPASSEDWITHREPAIRCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Non-Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGNONCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Critical Failure", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGCRITICALFAILCOUNT},
                                        New CSVColumn With {.Caption = "Packing" & vbCrLf & "Processed", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGCOUNT},
                                        New CSVColumn With {.Caption = "Destroyed" & vbCrLf & "(Non-Foreign Assets)", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.DESTROYEDCOUNT}
                                        })
                                    }
                ' The helper is created from the 41-column model.
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' False leads to the error return; the path is read only on success.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    ' The heading names the Operative Activity Detail Report.
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Detail Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' Success returns from inside the branch with the written file's path.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)
            Else
                ' Non-GALROREN detail layout. It ends at Dispatch Pick Assets, dropping every
                ' test-stage column and Destroyed.
                csvModel = New CSVExportModel With _
                                {
                                    .OutputFilename = fileName,
                                    .DataSource = result.Data,
                                     .Columns = New List(Of CSVColumn)( _
                                        {
                                        New CSVColumn With {.Caption = "User Role", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.USERROLENAME},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "By", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDUSERINITIALS},
                                        New CSVColumn With {.Caption = "Processed" & vbCrLf & "Date", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDDATE, .Format = CSVExportHelper.Constant.Constants.Format.Date},
                                        New CSVColumn With {.Caption = "Consignment" & vbCrLf & "Client", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.CONSIGNMENTCLIENTNAME},
                                        New CSVColumn With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETTYPENAME},
                                        New CSVColumn With {.Caption = "Model", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETMODELNAME},
                                        New CSVColumn With {.Caption = "Service" & vbCrLf & "Type", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICETYPENAME},
                                        New CSVColumn With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICECONTRACTNAME},
                                        New CSVColumn With {.Caption = "Scan & Sortation Expected" & vbCrLf & "or Additional Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.EXPECTEDORADDITIONALASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Foreign Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.FOREIGNASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Caps Applied", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.NOOFCAPSCOUNT},
                                        New CSVColumn With {.Caption = "Scan & Sortation" & vbCrLf & "Total Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETCHECKEDINCOUNT},
                                        New CSVColumn With {.Caption = "Check In" & vbCrLf & "Photos Taken", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.CHECKINPHOTOCOUNT},
                                        New CSVColumn With {.Caption = "Stocktake" & vbCrLf & "Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.STOCKTAKEASSETCOUNT},
                                        New CSVColumn With {.Caption = "Dispatch" & vbCrLf & "Pick Assets", .FieldName = SalesOrderLine_OperativeSummarySubTotalList.Fields.DISPATCHORDERPICKCOUNT}
                                        })
                                    }
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' Same failure message as the GALROREN branch, so callers see one heading for the
                ' detail report on every instance.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    ' On failure, the same heading text as the GALROREN branch is returned.
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Detail Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' Success returns the path, as in the other branch.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)
            End If

        End Function

#End Region



        ''' <summary>
        ''' Writes operative activity line by line from SalesOrderLine_OperativeProcessingList: one
        ''' row per processing record, with asset, client, service, activity, dispatch and
        ''' who-processed details. It takes the same filters as the operative summaries and makes no
        ''' client lookup. The model is filled by property assignment rather than an object
        ''' initialiser.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_OperativeProcessing(ByVal consignmentClientID As Integer?,
                                                                        ByVal dateFrom As Date,
                                                                        ByVal dateTo As Date, ByVal processedByUID As Integer?, ByVal userRoleID As Integer?, ByVal serviceContractID As Integer?, ByVal assetTypeID As Integer?, ByVal assetModelID As Integer?, Optional ByVal openFileInExcel As Boolean = False) _
                                                                        As Structures.JobHelperResult
            ' The file name is "Operative Activity Breakdown Report (<from> - <to>).csv" in dd MMM
            ' yyyy.
            Dim fileName = $"Operative Activity Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            'do a listing
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeProcessingList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' A listing failure returns the extended message by name as criticalErrorMessage.
            If Not result.Success Then
                Return New Structures.JobHelperResult(criticalErrorMessage:=result.ExtendedErrorMessage)
            End If

            ' An empty listing returns a parameterless result, and no file is written.
            If GeneralHelpers.IsEmpty(result.Data) Then
                Return New Structures.JobHelperResult
            End If


            'build a CSV from it
            Dim exportModel As New Model.CSVExportModel

            'filename
            exportModel.OutputFilename = fileName

            'set the data source for the report
            exportModel.DataSource = result.Data

            'set the columns for the report
            exportModel.Columns = New List(Of Model.CSVColumn) From {
                New Model.CSVColumn With {.Caption = "Serial No", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.ASSETSERIALNO},
                New Model.CSVColumn With {.Caption = $"Consignment{vbCrLf}Client", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.CONSIGNMENTCLIENTNAME},
                New Model.CSVColumn With {.Caption = $"Asset{vbCrLf}Type", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.ASSETTYPENAME},
                New Model.CSVColumn With {.Caption = "Model", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.ASSETMODELNAME},
                New Model.CSVColumn With {.Caption = $"Service{vbCrLf}Type", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.SERVICETYPENAME},
                New Model.CSVColumn With {.Caption = $"Service{vbCrLf}Contract", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.SERVICECONTRACTNAME},
                New Model.CSVColumn With {.Caption = "Processing Activity", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.OPERATIVEPROCESSINGSTATUSNAME},
                New Model.CSVColumn With {.Caption = "No of Caps", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.NOOFCAPS},
                New Model.CSVColumn With {.Caption = "Current Asset Status", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.ASSETSTATUSNAME},
                New Model.CSVColumn With {.Caption = "Dispatch Date", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.DISPATCHEDDATE, .Format = Constants.Format.Date},
                New Model.CSVColumn With {.Caption = "Dispatch Order No", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.DISPATCHORDERNO},
                New Model.CSVColumn With {.Caption = "Dispatch To Client", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.DISPATCHTOCLIENTNAME},
                New Model.CSVColumn With {.Caption = "Dispatch To Address", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.DISPATCHTOFULLADDRESS, .NewLineReplacement = Constants.NewLineReplacement.Comma},
                New Model.CSVColumn With {.Caption = $"Processing{vbCrLf}Date/Time", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.PROCESSEDDATETIME, .Format = Constants.Format.DateTime},
                New Model.CSVColumn With {.Caption = $"Processed{vbCrLf}By", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.PROCESSEDUSERINITIALS},
                New Model.CSVColumn With {.Caption = "User Role", .FieldName = DAL.Silos.SalesOrderLine_OperativeProcessingList.Fields.USERROLENAME}
                }

            'run the export
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' Two columns in the model above use special settings. DISPATCHTOFULLADDRESS sets
            ' NewLineReplacement to Comma, so line breaks inside the address are replaced as that
            ' setting defines. PROCESSEDDATETIME uses Format.DateTime rather than Date, which
            ' keeps the time of each activity. The dispatch date uses Format.Date.
            If Not exporter.ExportCSVFile(openFileInExcel) Then

                'error in CSV Export
                Return New Structures.JobHelperResult(criticalErrorMessage:=$"{"An error occurred while"} exporting the Operative Activity Breakdown Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

            Else

                'return file location
                Return New Structures.JobHelperResult(information:=exporter.FileFullName)

            End If


        End Function

        ''' <summary>
        ''' Writes the asset list from Asset_Export. The function takes 28 filter parameters, passes
        ''' all of them to the listing, and makes no lookup. Both layouts have 31 columns, covering
        ''' location, service, ownership, status, failure, model, manufacturer, client, consignment
        ''' and processing details.
        ''' </summary>
        Public Shared Function ExportAsset_List(ByVal AssetSerialNo As String,
                                                ByVal LocationID As Nullable(Of Integer),
                                                ByVal InStockStockLocationStockLocationID As Nullable(Of Integer),
                                                ByVal InStockHandlingUnitStockLocationName As String,
                                                ByVal InStockStockLocationName As String,
                                                ByVal InStockStockLocationNo As Nullable(Of Integer),
                                                ByVal AssetTypeID As Nullable(Of Integer),
                                                ByVal AssetModelID As Nullable(Of Integer),
                                                ByVal ModelGroupID As Nullable(Of Integer),
                                                ByVal ManufacturerID As Nullable(Of Integer),
                                                ByVal BadgeClientID As Nullable(Of Integer),
                                                ByVal LabelClientID As Nullable(Of Integer),
                                                ByVal ManufactureYear As Nullable(Of Integer),
                                                ByVal CompositeOwnerClientID As Nullable(Of Integer),
                                                ByVal FilterAssetStatusID As Nullable(Of Integer),
                                                ByVal FilterAssetMatchTypeID As Nullable(Of Integer),
                                                ByVal ConsignmentClientID As Nullable(Of Integer),
                                                ByVal ServiceContractID As Nullable(Of Integer),
                                                ByVal ReturnReasonID As Nullable(Of Integer),
                                                ByVal WorkflowTypeID As Nullable(Of Integer),
                                                ByVal SalesOrderID As Nullable(Of Integer),
                                                ByVal CriticalFailureCategoryID As Nullable(Of Integer),
                                                ByVal DeliveryFromDate As Nullable(Of Date),
                                                ByVal DeliveryToDate As Nullable(Of Date),
                                                ByVal IsInStorage As Boolean,
                                                ByVal IsNotInStorage As Boolean,
                                                ByVal HasNoManufactureYear As Boolean,
                                                ByVal FilterServiceTypeID As Integer?, Optional ByVal openFileInExcel As Boolean = False) _
                                                As Structures.JobHelperResult
            ' The file name is fixed: no client, date or filter appears in it, so every call
            ' passes the same OutputFilename.
            Dim fileName = "Asset List Report.csv"

            'do a listing
            Dim result = APSV.DataLayer.Asset_Export.Get(DeliveryFromDate, DeliveryToDate, AssetModelID, AssetSerialNo, AssetTypeID, BadgeClientID, ConsignmentClientID, FilterAssetStatusID, FilterServiceTypeID, IsInStorage, IsNotInStorage, LabelClientID, ManufacturerID, ManufactureYear, SalesOrderID, ServiceContractID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, LocationID, FilterAssetMatchTypeID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)

            ' The call above hands Asset_Export.Get its 28 arguments in an order unlike the
            ' signature. The three Boolean filters, IsInStorage, IsNotInStorage and
            ' HasNoManufactureYear, could be swapped without a compile error, so check each
            ' position against the Get signature.
            If Not result.Success Then
                ' A listing failure returns the extended message by name, with no path.
                Return New Structures.JobHelperResult(criticalErrorMessage:=result.ExtendedErrorMessage)
            End If

            ' IsEmpty is checked before the instance branch, so both layouts share the
            ' empty-result behaviour.
            If GeneralHelpers.IsEmpty(result.Data) Then
                ' An empty listing returns a parameterless result, and no file is written.
                Return New Structures.JobHelperResult
            End If

            ' The two branches differ only in the thirteenth column. The GALROREN instance exports
            ' "Workflow" (WORKFLOWTYPENAME), and every other instance exports "Return Reason"
            ' (RETURNREASONNAME) in that slot. All other captions, fields and their order are the
            ' same. A change to a shared column has to be made in both lists, or the file layouts
            ' drift apart between installations. Both filters, ReturnReasonID and WorkflowTypeID,
            ' are passed to the listing in every instance, whichever column is shown.
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.GALROREN Then
                'build a CSV from it
                Dim exportModel As New CSVExportHelper.Model.CSVExportModel

                'filename
                exportModel.OutputFilename = fileName

                'set the data source for the report
                exportModel.DataSource = result.Data

                'set the columns for the report
                exportModel.Columns = New List(Of CSVExportHelper.Model.CSVColumn) From {
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Serial No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETSERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Receipt Ref No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.WEIGHBRIDGETICKETNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Location", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Stock Location", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Handling Unit", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = $"Stock Cage / Delivery Pallet{vbCrLf}Ref", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Layer", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Service Type", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SERVICETYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Service Contract", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SERVICECONTRACTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Owner", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.COMPOSITEOWNERCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Check In Status", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETMATCHTYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Asset Status", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETSTATUSNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Workflow", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.WORKFLOWTYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Critical Failure Category", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CRITICALFAILURECATEGORYNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Critical Failure Notes", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CRITICALFAILSERVICEITEMNOTES},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Asset Type", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETTYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Model", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETMODELNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Model Group", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MODELGROUPNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Manufacturer", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTURERNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Module Serial No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MODULESERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Badge", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.BADGECLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Label", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LABELCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Manufacturer Serial/GUID", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTURERSERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Year of Manufacture", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTUREYEAR},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "No of Consignment Orders", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SALESORDERLINECOUNT},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Consignment Client", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CONSIGNMENTCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Consignment Order No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SALESORDERNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Arrival Date", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.COMPOSITEDELIVERYDATE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "In Storage", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ISINSTORAGE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Last Processed Date", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LASTPROCESSEDDATE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Last Processed By", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LASTPROCESSEDUSERINITIALS}
                    }

                'run the export
                Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
                ' In these models, Arrival Date and Last Processed Date carry no Format and In
                ' Storage is not marked IsBoolean. Those values therefore reach the helper with
                ' its default handling in both instance layouts.
                If Not exporter.ExportCSVFile(openFileInExcel) Then

                    'error in CSV Export
                    Return New Structures.JobHelperResult(criticalErrorMessage:=$"{"An error occurred while"} exporting the Asset List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

                Else

                    'return file location
                    Return New Structures.JobHelperResult(information:=exporter.FileFullName)

                End If
            Else
                'build a CSV from it
                Dim exportModel As New CSVExportHelper.Model.CSVExportModel

                'filename
                exportModel.OutputFilename = fileName

                'set the data source for the report
                exportModel.DataSource = result.Data

                'set the columns for the report
                exportModel.Columns = New List(Of CSVExportHelper.Model.CSVColumn) From {
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Serial No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETSERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Receipt Ref No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.WEIGHBRIDGETICKETNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Location", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Stock Location", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Handling Unit", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = $"Stock Cage / Delivery Pallet{vbCrLf}Ref", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Layer", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.INSTOCKSTOCKLOCATIONNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Service Type", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SERVICETYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Service Contract", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SERVICECONTRACTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Owner", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.COMPOSITEOWNERCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Check In Status", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETMATCHTYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Asset Status", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETSTATUSNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Return Reason", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.RETURNREASONNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Critical Failure Category", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CRITICALFAILURECATEGORYNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Critical Failure Notes", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CRITICALFAILSERVICEITEMNOTES},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Asset Type", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETTYPENAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Model", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ASSETMODELNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Model Group", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MODELGROUPNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Manufacturer", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTURERNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Module Serial No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MODULESERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Badge", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.BADGECLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Label", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LABELCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Manufacturer Serial/GUID", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTURERSERIALNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Year of Manufacture", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.MANUFACTUREYEAR},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "No of Consignment Orders", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SALESORDERLINECOUNT},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Consignment Client", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.CONSIGNMENTCLIENTNAME},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Consignment Order No", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.SALESORDERNO},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Arrival Date", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.COMPOSITEDELIVERYDATE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "In Storage", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.ISINSTORAGE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Last Processed Date", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LASTPROCESSEDDATE},
                    New CSVExportHelper.Model.CSVColumn With {.Caption = "Last Processed By", .FieldName = GALROREN.Common.DAL.Silos.Asset_Export.Fields.LASTPROCESSEDUSERINITIALS}
                    }

                'run the export
                Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
                ' Same result handling as the GALROREN branch. Keep the two messages identical so
                ' callers see one wording for the Asset List Report in every installation.
                If Not exporter.ExportCSVFile(openFileInExcel) Then

                    'error in CSV Export
                    Return New Structures.JobHelperResult(criticalErrorMessage:=$"{"An error occurred while"} exporting the Asset List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

                Else

                    'return file location
                    Return New Structures.JobHelperResult(information:=exporter.FileFullName)

                End If
            End If
        End Function



        ''' <summary>
        ''' Writes processing step results and failures from AssetServiceItem_CodeAndFailureExport,
        ''' one row per service step record. Filters include an optional client, asset type and
        ''' processed date range. Both the client and the asset type are looked up to build the file
        ''' name, so a failure of either lookup stops the export.
        ''' </summary>
        Public Shared Function ExportAssetServiceItem_CodeAndFailure(ProcessedFromDate? As Date, ProcessedToDate? As Date, AssetModelID? As Integer, AssetSerialNo As String, AssetTypeID? As Integer, ConsignmentClientID? As Integer, IsInStock As Boolean, ServiceContractID? As Integer, ServiceItemTypeID? As Integer, FilterAssetServiceItemStatusID? As Integer, FailureCategoryID? As Integer, IsLast As Boolean, RepairSuccessYNAnswerID? As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client is looked up with a nullable ID; a failure returns before the asset type
            ' is looked up.
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' The asset type is looked up for its name, which goes into the file name.
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' Both names come from the first row of their lookup. A DBNull name becomes Nothing
            ' and renders as empty text in the file name.
            Dim consignmentClientName = cci.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            Dim assetTypeName = ati.Data.Rows(0).Field(Of String)(Silos.AssetType.Fields.ASSETTYPENAME)
            ' The file name is "<client> <asset type> Processing Failures (<from> - <to>).csv".
            ' ProcessedFromDate and ProcessedToDate are Date?, and a Nothing bound formats as
            ' empty text, so an open range leaves " - " between the brackets.
            Dim exportFileName As String = $"{consignmentClientName} {assetTypeName} Processing Failures ({ProcessedFromDate:dd MMM yyyy} - {ProcessedToDate:dd MMM yyyy}).csv"

            ' [Get] is the same Get member, bracketed as an identifier. Order: dates, model,
            ' serial, type, failure category, step status, IsInStock, IsLast, repair answer,
            ' contract, step type, client. IsInStock and IsLast are adjacent Booleans, so swapping
            ' them compiles without warning.
            Dim aci = APSV.DataLayer.AssetServiceItem_CodeAndFailureExport.[Get](ProcessedFromDate, ProcessedToDate, AssetModelID, AssetSerialNo, AssetTypeID, FailureCategoryID, FilterAssetServiceItemStatusID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID, ConsignmentClientID)
            ' A failed export query returns its message in the five-argument form.
            If Not aci.Success Then Return New JobHelperResult(aci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' An empty export gives no file and no error.
            If GeneralHelpers.IsEmpty(aci.Data) Then Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

            ' 18 columns. ISINSTOCK and ISLAST are IsBoolean with YesNull. PROCESSEDDATETIME has
            ' no Format, so it is rendered by the helper's default. SOFTWARECODE appears under the
            ' caption "Report Value".
            Dim exportModel = New CSVExportModel() With {.OutputFilename = exportFileName, .DataSource = aci.Data, .Columns = New List(Of CSVColumn) From {
                             New CSVColumn() With {.Caption = "Serial No", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ASSETSERIALNO},
                             New CSVColumn() With {.Caption = "Asset" & vbCrLf & "Type", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ASSETTYPENAME},
                             New CSVColumn() With {.Caption = "Model", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ASSETMODELNAME},
                             New CSVColumn() With {.Caption = "Consignment" & vbCrLf & "Client", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.CONSIGNMENTCLIENTNAME},
                             New CSVColumn() With {.Caption = "Consignment" & vbCrLf & "Order No", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.SALESORDERNO},
                             New CSVColumn() With {.Caption = "Service" & vbCrLf & "Contract", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.SERVICECONTRACTNAME},
                             New CSVColumn() With {.Caption = "Asset" & vbCrLf & "Status", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ASSETSTATUSNAME},
                             New CSVColumn() With {.Caption = "In Stock?", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ISINSTOCK, .IsBoolean = True, .Format = Constants.Format.YesNull},
                             New CSVColumn() With {.Caption = "Most" & vbCrLf & "Recent CO?", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ISLAST, .IsBoolean = True, .Format = Constants.Format.YesNull},
                             New CSVColumn() With {.Caption = "Service Step", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.SERVICEITEMFULLNAME},
                             New CSVColumn() With {.Caption = "Failure" & vbCrLf & "Category", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.FAILURECATEGORYNAME},
                             New CSVColumn() With {.Caption = "Notes", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.SERVICEITEMNOTES},
                             New CSVColumn() With {.Caption = "Report" & vbCrLf & "Value", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.SOFTWARECODE},
                             New CSVColumn() With {.Caption = "Pre Test" & vbCrLf & "Result", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.PRETESTRESULTTEXT},
                             New CSVColumn() With {.Caption = "Post Test" & vbCrLf & "Result", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.POSTTESTRESULTTEXT},
                             New CSVColumn() With {.Caption = "Repair" & vbCrLf & "Pass/Fail?", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.REPAIRSUCCESSYNANSWERNAME},
                             New CSVColumn() With {.Caption = "Processing" & vbCrLf & "Step Status", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.ASSETSERVICEITEMSTATUSNAME},
                             New CSVColumn() With {.Caption = "Processed Date/Time", .FieldName = Silos.AssetServiceItem_CodeAndFailureExport.Fields.PROCESSEDDATETIME}
                             }
                        }
            ' The helper is created from the finished model.
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading here reads "exporting Processing Failures", without "the" or "Report",
            ' followed by a blank line and the helper text.
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Processing Failures:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            ' Success returns the path in the second slot of the five-argument form.
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes per-asset storage days from AssetStorage_ReportList, with an optional date range,
        ''' client, asset type and model. The client and asset type are both looked up, and either
        ''' failure ends the export before the listing is read.
        ''' </summary>
        Public Shared Function ExportAssetStorage(FromDate? As Date, ToDate? As Date, ConsignmentClientID? As Integer, Optional AssetTypeID? As Integer = Nothing, Optional AssetModelID? As Integer = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client lookup must succeed before anything else happens.
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' SafeRows(...)?. reads the field only when SafeRows returns a row. If SafeRows
            ' returns Nothing, the name is Nothing and no field read happens.
            Dim consignmentClientName = GeneralHelpers.SafeRows(cci.Data, 0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            Dim assetTypeName = GeneralHelpers.SafeRows(ati.Data, 0)?.Field(Of String)(Silos.AssetType.Fields.ASSETTYPENAME)
            ' The client name and a space are prepended only when ConsignmentClientID has a value.
            ' With a client the name is "<client> Asset Storage (<from> - <to>).csv"; without one
            ' it is "Asset Storage (<from> - <to>).csv". A Nothing date bound formats as empty
            ' text.
            Dim exportFileName As String = $"{If(ConsignmentClientID.HasValue, consignmentClientName & " ", "")}Asset Storage ({FromDate:dd MMM yyyy} - {ToDate:dd MMM yyyy}).csv"

            ' Listing order: dates, model, type, client.
            Dim ai = APSV.DataLayer.AssetStorage_ReportList.Get(FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID)
            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' No storage rows gives no file and no error.
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

            ' 11 columns. CHECKEDINDATETIME uses Format.DateTime, so the check-in time is kept.
            ' STORAGEDAYCOUNT is written as a plain count.
            Dim exportModel = New CSVExportModel() With {.OutputFilename = exportFileName, .DataSource = ai.Data, .Columns = New List(Of CSVColumn) From {
                             New CSVColumn() With {.Caption = "Serial No", .FieldName = Silos.AssetStorage_ReportList.Fields.ASSETSERIALNO},
                             New CSVColumn() With {.Caption = $"Current Stock{vbCrLf}Cage Ref & Layer", .FieldName = Silos.AssetStorage_ReportList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME},
                             New CSVColumn() With {.Caption = $"Service{vbCrLf}Contract", .FieldName = Silos.AssetStorage_ReportList.Fields.SERVICECONTRACTNAME},
                             New CSVColumn() With {.Caption = $"Asset{vbCrLf}Status", .FieldName = Silos.AssetStorage_ReportList.Fields.ASSETSTATUSNAME},
                             New CSVColumn() With {.Caption = $"Critical{vbCrLf}Failure Category", .FieldName = Silos.AssetStorage_ReportList.Fields.CRITICALFAILURECATEGORYNAME},
                             New CSVColumn() With {.Caption = $"Asset{vbCrLf}Type", .FieldName = Silos.AssetStorage_ReportList.Fields.ASSETTYPENAME},
                             New CSVColumn() With {.Caption = "Model", .FieldName = Silos.AssetStorage_ReportList.Fields.ASSETMODELNAME},
                             New CSVColumn() With {.Caption = $"Consignment{vbCrLf}Client", .FieldName = Silos.AssetStorage_ReportList.Fields.CONSIGNMENTCLIENTNAME},
                             New CSVColumn() With {.Caption = $"Consignment{vbCrLf}Order No", .FieldName = Silos.AssetStorage_ReportList.Fields.SALESORDERNO},
                             New CSVColumn() With {.Caption = $"Checked In{vbCrLf}Date/Time", .FieldName = Silos.AssetStorage_ReportList.Fields.CHECKEDINDATETIME, .Format = Constants.Format.DateTime},
                             New CSVColumn() With {.Caption = $"Days in{vbCrLf}Storage", .FieldName = Silos.AssetStorage_ReportList.Fields.STORAGEDAYCOUNT}
                             }
                        }
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading reads "exporting Asset Storage", followed by a blank line and the helper
            ' text.
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Asset Storage:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            ' Success returns the written file's path.
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function
        ''' <summary>
        ''' Writes stock cage storage totals from AssetStorage_Summary_ReportList, with the same
        ''' optional filters and lookups as ExportAssetStorage. Each row pairs a stock cage and its
        ''' grouping columns with two totals: assets in storage and asset days in storage.
        ''' </summary>
        Public Shared Function ExportAssetStorage_Summary(FromDate? As Date, ToDate? As Date, ConsignmentClientID? As Integer, Optional AssetTypeID? As Integer = Nothing, Optional AssetModelID? As Integer = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The client lookup must succeed before the export continues.
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' The asset type lookup must also succeed before the listing is read.
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' Same SafeRows guard as ExportAssetStorage for reading the client name.
            Dim consignmentClientName = GeneralHelpers.SafeRows(cci.Data, 0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            ' The file name has "Stock Cage Storage Summary" where ExportAssetStorage has "Asset
            ' Storage"; the rule for the client prefix is the same.
            Dim exportFileName As String = $"{If(ConsignmentClientID.HasValue, consignmentClientName & " ", "")}Stock Cage Storage Summary ({FromDate:dd MMM yyyy} - {ToDate:dd MMM yyyy}).csv"

            ' Listing order: dates, model, type, client.
            Dim ai = APSV.DataLayer.AssetStorage_Summary_ReportList.Get(FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID)
            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' An empty summary gives no file and no error.
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

            ' Nine columns, none formatted. The last two are totals: a count of assets and a count
            ' of asset days.
            Dim exportModel = New CSVExportModel() With {.OutputFilename = exportFileName, .DataSource = ai.Data, .Columns = New List(Of CSVColumn) From {
                             New CSVColumn() With {.Caption = $"Stock{vbCrLf}Cage", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.STOCKCAGESTOCKLOCATIONNAME},
                             New CSVColumn() With {.Caption = $"Service{vbCrLf}Contract", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.SERVICECONTRACTNAME},
                             New CSVColumn() With {.Caption = $"Asset{vbCrLf}Status", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.ASSETSTATUSNAME},
                             New CSVColumn() With {.Caption = $"Critical{vbCrLf}Failure Category", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.CRITICALFAILURECATEGORYNAME},
                             New CSVColumn() With {.Caption = $"Asset{vbCrLf}Type", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.ASSETTYPENAME},
                             New CSVColumn() With {.Caption = "Model", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.ASSETMODELNAME},
                             New CSVColumn() With {.Caption = $"Consignment{vbCrLf}Client", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.CONSIGNMENTCLIENTNAME},
                             New CSVColumn() With {.Caption = $"Number of Assets{vbCrLf}In Storage", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.TOTALASSETCOUNT},
                             New CSVColumn() With {.Caption = $"Asset Days{vbCrLf}In Storage", .FieldName = Silos.AssetStorage_Summary_ReportList.Fields.TOTALSTORAGEDAYCOUNT}
                             }
                        }
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading reads "exporting Stock Cage Storage".
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Stock Cage Storage:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes asset movements from Movement_ReportList, filtered by 19 optional criteria, with
        ''' no lookup. Each row gives the movement type, from and to stock items, asset, ownership,
        ''' workflow, dispatch, consignment, stocktake and who added it.
        ''' </summary>
        Public Shared Function ExportMovement_List(FromLocationID? As Integer, MovementTypeID? As Integer, ConsignmentClientID? As Integer, OwnerClientID? As Integer, DispatchOrderID? As Integer, ChargeableDispatchOrderID? As Integer, FilterFromStockLocationName As String, FilterToStockLocationName As String, FromDate? As Date, ToDate? As Date, AssetTypeID? As Integer, AssetModelID? As Integer, ModelGroupID? As Integer, ManufacturerID? As Integer, ReturnReasonID? As Integer, WorkflowTypeID? As Integer, ServiceContractID? As Integer, AssetSerialNo As String, AddedByUID? As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' Fixed file name for every call, whatever the filters.
            Dim CSVFileName = "Movement List Report.csv"
            ' Listing order: dates, user, model, serial, type, chargeable dispatch order, client,
            ' dispatch order, from and to location names, from location, manufacturer, movement
            ' type, owner, return reason, model group, workflow, contract. DispatchOrderID and
            ' ChargeableDispatchOrderID are both Integer? and sit near each other, so their
            ' positions matter.
            Dim ai = APSV.DataLayer.Movement_ReportList.Get(FromDate, ToDate, AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, ChargeableDispatchOrderID, ConsignmentClientID, DispatchOrderID, FilterFromStockLocationName, FilterToStockLocationName, FromLocationID, ManufacturerID, MovementTypeID, OwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)

            ' A failure returns the extended message in the five-argument form.
            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' An empty listing gives no file and no error.
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

            ' 18 columns with no Format, so ADDEDDATETIME uses the helper's default. Two dispatch
            ' columns read different fields: "Picked On Dispatch Order No" reads DISPATCHORDERNO
            ' and "Asset Dispatch Order No" reads CHARGEABLEDISPATCHORDERNO.
            Dim exportModel = New CSVExportModel() With {.OutputFilename = CSVFileName, .DataSource = ai.Data, .Columns = New List(Of CSVColumn) From {
                             New CSVColumn() With {.Caption = "Movement Type", .FieldName = Silos.Movement_ReportList.Fields.MOVEMENTTYPENAME},
                             New CSVColumn() With {.Caption = "From Stock Item", .FieldName = Silos.Movement_ReportList.Fields.FROMSTOCKLOCATIONFULLNAME},
                             New CSVColumn() With {.Caption = "To Stock Item", .FieldName = Silos.Movement_ReportList.Fields.TOSTOCKLOCATIONFULLNAME},
                             New CSVColumn() With {.Caption = "Serial No", .FieldName = Silos.Movement_ReportList.Fields.ASSETSERIALNO},
                             New CSVColumn() With {.Caption = "Consignment Client", .FieldName = Silos.Movement_ReportList.Fields.CONSIGNMENTCLIENTNAME},
                             New CSVColumn() With {.Caption = "Owner", .FieldName = Silos.Movement_ReportList.Fields.OWNERCLIENTNAME},
                             New CSVColumn() With {.Caption = "Service Contract", .FieldName = Silos.Movement_ReportList.Fields.SERVICECONTRACTNAME},
                             New CSVColumn() With {.Caption = "Workflow", .FieldName = Silos.Movement_ReportList.Fields.WORKFLOWTYPENAME},
                             New CSVColumn() With {.Caption = "Asset Type", .FieldName = Silos.Movement_ReportList.Fields.ASSETTYPENAME},
                             New CSVColumn() With {.Caption = "Model", .FieldName = Silos.Movement_ReportList.Fields.ASSETMODELNAME},
                             New CSVColumn() With {.Caption = "Model Group", .FieldName = Silos.Movement_ReportList.Fields.MODELGROUPNAME},
                             New CSVColumn() With {.Caption = "Return Reason", .FieldName = Silos.Movement_ReportList.Fields.RETURNREASONNAME},
                             New CSVColumn() With {.Caption = "Picked On Dispatch Order No", .FieldName = Silos.Movement_ReportList.Fields.DISPATCHORDERNO},
                             New CSVColumn() With {.Caption = "Asset Dispatch Order No", .FieldName = Silos.Movement_ReportList.Fields.CHARGEABLEDISPATCHORDERNO},
                             New CSVColumn() With {.Caption = "Consignment Order No", .FieldName = Silos.Movement_ReportList.Fields.SALESORDERNO},
                             New CSVColumn() With {.Caption = "Stocktake Ref", .FieldName = Silos.Movement_ReportList.Fields.STOCKTAKEREF},
                             New CSVColumn() With {.Caption = "Added By", .FieldName = Silos.Movement_ReportList.Fields.ADDEDBYUSERINITALS},
                             New CSVColumn() With {.Caption = "Added Date/Time", .FieldName = Silos.Movement_ReportList.Fields.ADDEDDATETIME}
                             }
                        }
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The heading names the Movement List Report.
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting the Movement List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            ' Success returns the path.
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function



        ''' <summary>
        ''' Exports Stock Location Movement list data to csv
        ''' </summary>
        Public Shared Function ExportStockLocationMovement_List(MovementTypeID As Integer?, ItemStockLocationTypeID As Integer?, FromLocationID As Integer?, FromStockLocationStockLocationID As Integer?, FromHandlingUnitStockLocationName As String, ToLocationID As Integer?, ToStockLocationStockLocationID As Integer?, ToHandlingUnitStockLocationName As String, ItemStockLocationName As String, PickListRef As String, StocktakeRef As String, DispatchOrderNo As Integer?, ConsignmentClientID As Integer?, StockCageOwnerClientID As Integer?, IsInternal As Boolean, AddedByUID As Integer?, AddedFromDate As DateTime?, AddedToDate As DateTime?, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' Fixed file name for every call; the filters do not appear in it.
            Dim FileName = "Stock Item Movement List Report.csv"

            ' Listing order: dates, user, client, dispatch order no, from handling unit name, from
            ' location, from stock location, IsInternal, item name, item type, movement type, pick
            ' list ref, cage owner, stocktake ref, to handling unit name, to location, to stock
            ' location. IsInternal is the only Boolean and is always supplied.
            Dim CacheItem = APSV.DataLayer.StockLocationMovement_ReportList.Get(AddedFromDate, AddedToDate, AddedByUID, ConsignmentClientID, DispatchOrderNo, FromHandlingUnitStockLocationName, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationName, ItemStockLocationTypeID, MovementTypeID, PickListRef, StockCageOwnerClientID, StocktakeRef, ToHandlingUnitStockLocationName, ToLocationID, ToStockLocationStockLocationID)

            ' A failed listing stops the export here.
            If Not CacheItem.Success Then
                ' The extended message is the only argument of the failure result.
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' The empty-listing check comes after the failure check, so Data is examined only when
            ' the call succeeded.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                ' An empty listing returns a parameterless result, and no file is written.
                Return New JobHelperResult
            End If

            ' 17 columns. ISINTERNAL is listed without IsBoolean and ADDEDDATETIME without Format,
            ' so both go through the helper's default handling. The caption "Transfer List Ref"
            ' reads PICKLISTREF.
            Dim exportModel As New CSVExportModel With {
                .OutputFilename = FileName,
                .DataSource = CacheItem.Data,
                .Columns = New List(Of CSVColumn) From {
                    New CSVColumn With {
                        .Caption = "Movement Type",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.MOVEMENTTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Stock Item Ref",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.ITEMSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Stock Item Type",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.ITEMSTOCKLOCATIONTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "From Location",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.FROMLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "From Stock Location",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "From Handling Unit",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "To Location",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.TOLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "To Stock Location",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "To Handling Unit",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Transfer List Ref",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.PICKLISTREF
                    },
                    New CSVColumn With {
                        .Caption = "Stocktake Ref",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.STOCKTAKEREF
                    },
                    New CSVColumn With {
                        .Caption = "Dispatch Order No",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.DISPATCHORDERNO
                    },
                    New CSVColumn With {
                        .Caption = "Consignment Client",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.CONSIGNMENTCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Owner",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.STOCKCAGEOWNERCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Internal Use Only?",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.ISINTERNAL
                    },
                    New CSVColumn With {
                        .Caption = "Movement By",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.ADDEDBYUSERINITIALS
                    },
                    New CSVColumn With {
                        .Caption = "Movement Date/Time",
                        .FieldName = DAL.Silos.StockLocationMovement_ReportList.Fields.ADDEDDATETIME
                        }
                    }
            }
            ' The helper takes the finished model.
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The helper's Boolean picks between the two returns.
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The heading names the Stock Item Movement List Report, followed by a blank line
                ' and the helper's message.
                Return New JobHelperResult($"{"An error occurred while"} exporting the Stock Item Movement List Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' Success returns the path with criticalErrorMessage set to Nothing by name.
                Return New JobHelperResult(criticalErrorMessage:=Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' Writes the current in-stock asset list from CalcInStockAsset, which takes no filters;
        ''' openFileInExcel is the only parameter.
        ''' </summary>
        Public Shared Function ExportInStockAsset_List(Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' The file is dated by APSV.SysDate in dd MMMM yyyy, with the full month name, unlike
            ' the abbreviated month used by the range-based reports.
            Dim FileName = $"In Stock Asset List Report - {APSV.SysDate:dd MMMM yyyy}.csv"

            ' Get is called with no arguments.
            Dim CacheItem = APSV.DataLayer.CalcInStockAsset.Get
            ' A failed call returns its extended message.
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' An empty list returns a parameterless result, and no file is written.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' ForceStringInExcel is set to False explicitly, as in the asset event and invoiceable
            ' activity exports; the other models here leave it unset. There are 18 columns, none
            ' formatted. "SKU" reads THNREPORTMODELGROUPNAME and "Repeat Receipts" reads
            ' DISPATCHEDSALESORDERLINECOUNT.
            Dim exportModel As New CSVExportModel With {
                .OutputFilename = FileName,
                .DataSource = CacheItem.Data,
                .ForceStringInExcel = False,
                .Columns = New List(Of CSVColumn) From {
                    New CSVColumn With {
                        .Caption = "Serial No",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.ASSETSERIALNO
                    },
                    New CSVColumn With {
                        .Caption = "Asset Type",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.ASSETTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Model",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.ASSETMODELNAME
                    },
                    New CSVColumn With {
                        .Caption = "SKU",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.THNREPORTMODELGROUPNAME
                    },
                    New CSVColumn With {
                        .Caption = "Consignment Client",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.CONSIGNMENTCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Tracking Code",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.TRACKINGCODE
                    },
                    New CSVColumn With {
                        .Caption = "Return Reason",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.RETURNREASONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Owner (or Suggested)",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.COMPOSITEOWNERCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Badge Client",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.BADGECLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Manufacturer GUID",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.MANUFACTURERSERIALNO
                    },
                    New CSVColumn With {
                        .Caption = "Check In Status",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.ASSETMATCHTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Asset Status",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.ASSETSTATUSNAME
                    },
                    New CSVColumn With {
                        .Caption = "Repat Status",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.REPATASSETSTATUSNAME
                    },
                    New CSVColumn With {
                        .Caption = "Warehouse Location",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.LOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Racking Location",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.STOCKLOCATIONSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Handling Unit",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.HANDLINGUNITSTOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Pallet",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.STOCKLOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Repeat Receipts",
                        .FieldName = DAL.Silos.CalcInStockAsset.Fields.DISPATCHEDSALESORDERLINECOUNT
                        }
                        }
                    }
            ' The helper is created from the finished model.
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            ' False leads to the error return; FileFullName is read only on success.
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The heading is followed by a blank line and the helper's message.
                Return New JobHelperResult($"{"An error occurred while"} exporting the InStock Asset List Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' Success returns the path with no critical error.
                Return New JobHelperResult(criticalErrorMessage:=Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' Writes asset events from AssetEvent, which takes no filters. The file is named after the
        ''' event cut-off time stored in the config row, not after anything in the event data.
        ''' </summary>
        Public Shared Function ExportAssetEvent(Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The config is read first; both its checks must pass before the event listing is
            ' read.
            Dim cItemConfig = APSV.DataLayer.Config.Get()
            ' A failed config read returns its extended message.
            If Not cItemConfig.Success Then Return New JobHelperResult(cItemConfig.ExtendedErrorMessage)
            ' IsSingleRow guards the Rows(0) read on the next line. If it fails,
            ' SingleRowDataErrorMessage is returned instead.
            If Not cItemConfig.IsSingleRow Then Return New JobHelperResult(cItemConfig.SingleRowDataErrorMessage)

            ' ASSETEVENTTODATETIME is formatted as dd MMMM yyyy HH mm: full month name, then
            ' 24-hour hour and minutes separated by a space. A colon there would not be valid in a
            ' Windows file name.
            Dim FileName = $"Asset Events Report - {cItemConfig.Data.Rows(0).Field(Of Date)(DAL.Silos.Config.Fields.ASSETEVENTTODATETIME):dd MMMM yyyy HH mm}.csv"

            ' The events are fetched only after the config read succeeded.
            Dim CacheItem = APSV.DataLayer.AssetEvent.Get
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' An empty event listing returns a parameterless result, and no file is written.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' 14 columns, none formatted; PROCESSEDDATETIME under "Activity Date/Time" uses the
            ' helper's default. ForceStringInExcel is False, as in the in-stock list.
            Dim exportModel As New CSVExportModel With {
                .OutputFilename = FileName,
                .DataSource = CacheItem.Data,
                .ForceStringInExcel = False,
                .Columns = New List(Of CSVColumn) From {
                    New CSVColumn With {
                        .Caption = "Consignment Client",
                        .FieldName = DAL.Silos.AssetEvent.Fields.CONSIGNMENTCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Serial No",
                        .FieldName = DAL.Silos.AssetEvent.Fields.ASSETSERIALNO
                    },
                    New CSVColumn With {
                        .Caption = "Asset Type",
                        .FieldName = DAL.Silos.AssetEvent.Fields.ASSETTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Model",
                        .FieldName = DAL.Silos.AssetEvent.Fields.ASSETMODELNAME
                    },
                    New CSVColumn With {
                        .Caption = "Asset Event Type",
                        .FieldName = DAL.Silos.AssetEvent.Fields.ASSETEVENTTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Activity Date/Time",
                        .FieldName = DAL.Silos.AssetEvent.Fields.PROCESSEDDATETIME
                    },
                    New CSVColumn With {
                        .Caption = "Owner Company",
                        .FieldName = DAL.Silos.AssetEvent.Fields.COMPOSITEOWNERCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "SKU",
                        .FieldName = DAL.Silos.AssetEvent.Fields.THNREPORTMODELGROUPNAME
                    },
                    New CSVColumn With {
                        .Caption = "Return Reason",
                        .FieldName = DAL.Silos.AssetEvent.Fields.RETURNREASONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Tracking Code",
                        .FieldName = DAL.Silos.AssetEvent.Fields.TRACKINGCODE
                    },
                    New CSVColumn With {
                        .Caption = "Warehouse Location",
                        .FieldName = DAL.Silos.AssetEvent.Fields.LOCATIONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Dispatch to Address",
                        .FieldName = DAL.Silos.AssetEvent.Fields.DISPATCHTOFULLADDRESS
                    },
                    New CSVColumn With {
                        .Caption = "Dispatch Order Ref",
                        .FieldName = DAL.Silos.AssetEvent.Fields.DISPATCHORDERFULLNAME
                    },
                    New CSVColumn With {
                        .Caption = "Dispatch Load Ref",
                        .FieldName = DAL.Silos.AssetEvent.Fields.DISPATCHLOADNOTEXT
                        }
                        }
                    }
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The heading names the Asset Events Report.
                Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Events Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' Success returns the path.
                Return New JobHelperResult(criticalErrorMessage:=Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' Writes invoiceable activity from ClientInvoiceLine_ReportList, with an optional
        ''' processed date as the only filter.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_ReportList(ProcessedDate? As DateTime, Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The date in the file name comes from APSV.SysDate, not ProcessedDate. Two runs with
            ' different ProcessedDate values but the same SysDate date therefore pass the same
            ' OutputFilename.
            Dim FileName = $"Invoiceable Activity Report - {APSV.SysDate:dd MMMM yyyy}.csv"

            ' ProcessedDate is passed as the only filter, including when it is Nothing.
            Dim CacheItem = APSV.DataLayer.ClientInvoiceLine_ReportList.Get(ProcessedDate)

            ' A failed listing returns its extended message.
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' An empty listing returns a parameterless result.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' 11 columns, none formatted. ForceStringInExcel is False, as in the in-stock and
            ' asset event exports.
            Dim exportModel As New CSVExportModel With {
                .OutputFilename = FileName,
                .DataSource = CacheItem.Data,
                .ForceStringInExcel = False,
                .Columns = New List(Of CSVColumn) From {
                    New CSVColumn With {
                        .Caption = "Consignment Client",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.CONSIGNMENTCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Serial No",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.ASSETSERIALNO
                    },
                    New CSVColumn With {
                        .Caption = "Asset Type",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.ASSETTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Model",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.ASSETMODELNAME
                    },
                    New CSVColumn With {
                        .Caption = "Invoice Line Type",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.INVOICELINETYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Activity Date/Time",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.PROCESSEDDATETIME
                    },
                    New CSVColumn With {
                        .Caption = "Owner Company",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.COMPOSITEOWNERCLIENTNAME
                    },
                    New CSVColumn With {
                        .Caption = "SKU",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.THNREPORTMODELGROUPNAME
                    },
                    New CSVColumn With {
                        .Caption = "Return Reason",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.RETURNREASONNAME
                    },
                    New CSVColumn With {
                        .Caption = "Tracking Code",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.TRACKINGCODE
                    },
                    New CSVColumn With {
                        .Caption = "Warehouse Location",
                        .FieldName = DAL.Silos.ClientInvoiceLine_ReportList.Fields.LOCATIONNAME
                        }
                        }
                    }
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The heading names the Invoiceable Activity Report.
                Return New JobHelperResult($"{"An error occurred while"} exporting the Invoiceable Activity Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' Success returns the path.
                Return New JobHelperResult(criticalErrorMessage:=Nothing, objCsvExportHelper.FileFullName)
            End If
        End Function

        ''' <summary>
        ''' Writes the asset activity lines of one client invoice. The invoice row is read first for
        ''' its reference, which starts the file name. The lines then come from
        ''' ClientInvoiceLine_AssetActivity for the same ID.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_AssetActivity(clientInvoiceID As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice lookup must succeed and return a single row before INVOICEREF is read
            ' from Rows(0).
            Dim cItemInvoice = APSV.DataLayer.ClientInvoice.Get(clientInvoiceID)
            If Not cItemInvoice.Success Then Return New JobHelperResult(cItemInvoice.ExtendedErrorMessage)
            ' IsSingleRow guards the first-row read below.
            If Not cItemInvoice.IsSingleRow Then Return New JobHelperResult(cItemInvoice.SingleRowDataErrorMessage)

            ' The file name is "<invoice ref> Asset Activity Breakdown Report.csv"; no date is
            ' added.
            Dim FileName = $"{cItemInvoice.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Asset Activity Breakdown Report.csv"

            ' The same clientInvoiceID drives both lookups.
            Dim CacheItem = APSV.DataLayer.ClientInvoiceLine_AssetActivity.Get(clientInvoiceID)
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' An invoice with no activity lines returns a parameterless result.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' 16 columns. PROCESSEDDATE uses Format.Date, and CLIENTPRICE and LINEPRICEEXCVAT both
            ' use Money2DP; ITEMQTY is a plain value. Every invoice export from here on ends with
            ' the same Quantity, Item Price and Total Price columns.
            Dim exportModel As New CSVExportModel With {
                .OutputFilename = FileName,
                .DataSource = CacheItem.Data,
                .Columns = New List(Of CSVColumn) From {
                    New CSVColumn With {
                        .Caption = "Line Type",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.INVOICELINETYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Asset Serial No",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.ASSETSERIALNO
                    },
                    New CSVColumn With {
                        .Caption = "Asset Type",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.ASSETTYPENAME
                    },
                    New CSVColumn With {
                        .Caption = "Model",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.ASSETMODELNAME
                    },
                    New CSVColumn With {
                        .Caption = "Smart Metering Group",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.SMARTMETERGROUPNAME
                    },
                    New CSVColumn With {
                        .Caption = "Hazard Group",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.HAZARDGROUPNAME
                    },
                    New CSVColumn With {
                        .Caption = "Service Contract",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.SERVICECONTRACTNAME
                    },
                    New CSVColumn With {
                        .Caption = "Service Step",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.SERVICEITEMFULLNAME
                    },
                    New CSVColumn With {
                        .Caption = "Failure Code",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.FAILURECATEGORYNAME
                    },
                    New CSVColumn With {
                        .Caption = "Consignment Order",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.SALESORDERNO
                    },
                    New CSVColumn With {
                        .Caption = "Dispatch Order No",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.DISPATCHORDERNO
                    },
                    New CSVColumn With {
                        .Caption = "Certificate of Destruction",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.CERTIFICATENOTEXT
                    },
                    New CSVColumn With {
                        .Caption = "Date",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.PROCESSEDDATE,
                        .Format = CSVExportHelper.Constant.Constants.Format.Date
                    },
                    New CSVColumn With {
                        .Caption = "Quantity",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.ITEMQTY
                    },
                    New CSVColumn With {
                        .Caption = "Item Price",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.CLIENTPRICE,
                        .Format = CSVExportHelper.Constant.Constants.Format.Money2DP
                    },
                    New CSVColumn With {
                        .Caption = "Total Price",
                        .FieldName = DAL.Silos.ClientInvoiceLine_AssetActivity.Fields.LINEPRICEEXCVAT,
                        .Format = CSVExportHelper.Constant.Constants.Format.Money2DP
                        }
                        }
                    }
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The heading says "Asset Activity Report", without "Breakdown".
                Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Activity Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' Success returns the path.
                Return New JobHelperResult(criticalErrorMessage:=Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function



        ''' <summary>
        ''' Writes the monthly fee lines of one client invoice. The invoice is looked up for its
        ''' reference, then five columns are exported from ClientInvoiceLine_MonthlyFee.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_MonthlyFee(clientInvoiceID As Integer,
                                      Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' One CacheItem variable serves both calls. The invoice reference has to be read into
            ' filename before the second Get replaces cache.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            ' A failed invoice lookup returns its message.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' IsSingleRow guards the Rows(0) read.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The file name is "<invoice ref> Monthly Fee Breakdown Report.csv".
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Monthly Fee Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_MonthlyFee.Get(clientInvoiceID)

            ' cache now holds the fee lines, so this check is about the second call.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' No fee lines gives a parameterless result.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Date uses Format.Date, and both prices use Money2DP.
            Dim model As New CSVExportModel With
                {
                    .OutputFilename = filename,
                    .DataSource = cache.Data,
                .Columns = New List(Of CSVColumn)({
                    New CSVColumn With
                        {
                            .Caption = "Line Type",
                            .FieldName = DAL.Silos.ClientInvoiceLine_MonthlyFee.Fields.INVOICELINETYPENAME
                        },
                        New CSVColumn With
                        {
                            .Caption = "Date",
                            .FieldName = DAL.Silos.ClientInvoiceLine_MonthlyFee.Fields.PROCESSEDDATE,
                            .Format = Constant.Constants.Format.Date
                        },
                   New CSVColumn With
                        {
                            .Caption = "Quantity",
                            .FieldName = DAL.Silos.ClientInvoiceLine_MonthlyFee.Fields.ITEMQTY
                        },
                   New CSVColumn With
                        {
                            .Caption = "Item Price",
                            .FieldName = DAL.Silos.ClientInvoiceLine_MonthlyFee.Fields.CLIENTPRICE,
                            .Format = Constant.Constants.Format.Money2DP
                        },
                   New CSVColumn With
                        {
                            .Caption = "Total Price",
                            .FieldName = DAL.Silos.ClientInvoiceLine_MonthlyFee.Fields.LINEPRICEEXCVAT,
                            .Format = Constant.Constants.Format.Money2DP
                        }
                     })
                }


            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' False leads to the error return.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Monthly Fee Report:" &
                    $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' Success returns the path.
            Return New JobHelperResult(criticalErrorMessage:=Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' Writes destruction-by-weight lines of one client invoice from
        ''' ClientInvoiceLine_TonneDestroyed. The file name and error heading both say "KG
        ''' Destroyed".
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_TonneDestroyed(clientInvoiceID As Integer,
                                     Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice is read first; cache is then reused for the lines, so the reference is
            ' captured before the reassignment.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' IsSingleRow guards the Rows(0) read.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The file name is "<invoice ref> KG Destroyed Breakdown Report.csv".
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} KG Destroyed Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_TonneDestroyed.Get(clientInvoiceID)

            ' This check is on the destruction lines returned by the second Get.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(cache.Data) Then
                ' No lines gives a parameterless result.
                Return New JobHelperResult
            End If

            ' Six columns: line type, certificate number, date (Format.Date), quantity, and the
            ' two prices in Money2DP.
            Dim model As New CSVExportModel With
                {
                    .OutputFilename = filename,
                    .DataSource = cache.Data,
                    .Columns = New List(Of CSVColumn)({
                        New CSVColumn With
                            {
                                .Caption = "Line Type",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.INVOICELINETYPENAME
                            },
                            New CSVColumn With
                            {
                                .Caption = "Certificate of Destruction",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.CERTIFICATENOTEXT
                            },
                            New CSVColumn With
                            {
                                .Caption = "Date",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.PROCESSEDDATE,
                                .Format = Constant.Constants.Format.Date
                            },
                       New CSVColumn With
                            {
                                .Caption = "Quantity",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.ITEMQTY
                            },
                       New CSVColumn With
                            {
                                .Caption = "Item Price",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.CLIENTPRICE,
                                .Format = Constant.Constants.Format.Money2DP
                            },
                       New CSVColumn With
                            {
                                .Caption = "Total Price",
                                .FieldName = DAL.Silos.ClientInvoiceLine_TonneDestroyed.Fields.LINEPRICEEXCVAT,
                                .Format = Constant.Constants.Format.Money2DP
                            }
                         })
                }


            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' False leads to the error return.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the KG Destroyed Report:" &
                        $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' Success returns the path.
            Return New JobHelperResult(criticalErrorMessage:=Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' Writes cost-plus transport lines of one client invoice from
        ''' ClientInvoiceLine_CostPlusTransport, following the same invoice-then-lines sequence.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_CostPlusTransport(clientInvoiceID As Integer,
                                           Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice row is read for its reference before cache is reused.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' IsSingleRow guards the Rows(0) read.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The file name is "<invoice ref> Cost Plus Transport Breakdown Report.csv".
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Cost Plus Transport Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_CostPlusTransport.Get(clientInvoiceID)

            ' This check is on the transport lines.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(cache.Data) Then
                ' No lines gives a parameterless result.
                Return New JobHelperResult
            End If

            ' Eight columns: line type, consignment order, dispatch order number and load, date
            ' (Format.Date), quantity, and two Money2DP prices.
            Dim model As New CSVExportModel With
                   {
                       .OutputFilename = filename,
                       .DataSource = cache.Data,
                       .Columns = New List(Of CSVColumn)({
                           New CSVColumn With
                               {
                                   .Caption = "Line Type",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.INVOICELINETYPENAME
                               },
                               New CSVColumn With
                               {
                                   .Caption = "Consignment Order",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.SALESORDERNO
                               },
                               New CSVColumn With
                               {
                                   .Caption = "Dispatch Order No",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.DISPATCHORDERNO
                               },
                               New CSVColumn With
                               {
                                   .Caption = "Dispatch Order Load",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.DISPATCHLOADNO
                               },
                               New CSVColumn With
                               {
                                   .Caption = "Date",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.PROCESSEDDATE,
                                   .Format = Constant.Constants.Format.Date
                               },
                          New CSVColumn With
                               {
                                   .Caption = "Quantity",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.ITEMQTY
                               },
                          New CSVColumn With
                               {
                                   .Caption = "Item Price",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.ITEMCOST,
                                   .Format = Constant.Constants.Format.Money2DP
                               },
                          New CSVColumn With
                               {
                                   .Caption = "Total Price",
                                   .FieldName = DAL.Silos.ClientInvoiceLine_CostPlusTransport.Fields.LINEPRICEEXCVAT,
                                   .Format = Constant.Constants.Format.Money2DP
                               }
                            })
                   }

            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' False leads to the error return.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Cost Plus Transport Report:" &
                                           $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' Success returns the path.
            Return New JobHelperResult(criticalErrorMessage:=Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' Writes per-asset storage lines of one client invoice from
        ''' ClientInvoiceLine_AssetStorage, following the same invoice-then-lines sequence.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_AssetStorage(clientInvoiceID As Integer,
                                           Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice row is read first; cache is later replaced by the storage lines.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' IsSingleRow guards the Rows(0) read.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The file name is "<invoice ref> Asset Storage Breakdown Report.csv".
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Asset Storage Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_AssetStorage.Get(clientInvoiceID)

            ' This check is on the storage lines.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(cache.Data) Then
                ' No lines gives a parameterless result.
                Return New JobHelperResult
            End If

            ' 14 columns. Four dates use Format.Date: the storage period (FROMDATE, TODATE) and
            ' the asset's own stored dates (COMPOSITESTARTDATE, COMPOSITEENDDATE). Two flags are
            ' IsBoolean with YesNo. NOOFDAYS and ITEMQTY are plain values, and the prices use
            ' Money2DP.
            Dim model As New CSVExportModel With
                {
                    .OutputFilename = filename,
                    .DataSource = cache.Data,
                    .Columns = New List(Of CSVColumn)({
                        New CSVColumn With
                            {
                                .Caption = "Line Type",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.INVOICELINETYPENAME
                            },
                            New CSVColumn With
                            {
                                .Caption = "Asset Serial No",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.ASSETSERIALNO
                            },
                            New CSVColumn With
                            {
                                .Caption = "Storage Period From",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.FROMDATE,
                                .Format = Constant.Constants.Format.Date
                            },
                            New CSVColumn With
                            {
                                .Caption = "Storage Period To",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.TODATE,
                                .Format = Constant.Constants.Format.Date
                            },
                            New CSVColumn With
                            {
                                .Caption = "Asset Stored Date From",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.COMPOSITESTARTDATE,
                                .Format = Constant.Constants.Format.Date
                            },
                            New CSVColumn With
                            {
                                .Caption = "Asset Stored Date To",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.COMPOSITEENDDATE,
                                .Format = Constant.Constants.Format.Date
                            },
                            New CSVColumn With
                            {
                                .Caption = "Asset Days in Storage",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.NOOFDAYS
                            },
                            New CSVColumn With
                            {
                                .Caption = "Last Pallet",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.LASTSTOCKLOCATIONNAME
                            },
                            New CSVColumn With
                            {
                                .Caption = "Last Asset Status",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.LASTASSETSTATUSNAME
                            },
                            New CSVColumn With
                            {
                                .Caption = "Dangerous Battery?",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.ISHAZARDOUSBATTERYANDDESTRUCTIONAPPROVED,
                                .IsBoolean = True,
                                .Format = Constant.Constants.Format.YesNo
                            },
                            New CSVColumn With
                            {
                                .Caption = "Apply RH&D",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.ISRHD,
                                .IsBoolean = True,
                                .Format = Constant.Constants.Format.YesNo
                            },
                       New CSVColumn With
                            {
                                .Caption = "Quantity",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.ITEMQTY
                            },
                       New CSVColumn With
                            {
                                .Caption = "Item Price",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.CLIENTPRICE,
                                .Format = Constant.Constants.Format.Money2DP
                            },
                       New CSVColumn With
                            {
                                .Caption = "Total Price",
                                .FieldName = DAL.Silos.ClientInvoiceLine_AssetStorage.Fields.LINEPRICEEXCVAT,
                                .Format = Constant.Constants.Format.Money2DP
                            }
                         })
                }


            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' False leads to the error return.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Asset Storage Report:" &
                        $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' Success returns the path.
            Return New JobHelperResult(criticalErrorMessage:=Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' Writes pallet storage lines of one client invoice from ClientInvoiceLine_PalletStorage,
        ''' following the same invoice-then-lines sequence.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_PalletStorage(clientInvoiceID As Integer,
                                   Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice row is read first for its reference.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' IsSingleRow guards the Rows(0) read.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The file name is "<invoice ref> Pallet Storage Breakdown Report.csv".
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Pallet Storage Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_PalletStorage.Get(clientInvoiceID)

            ' This check is on the pallet lines returned by the second Get.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(cache.Data) Then
                ' No lines gives a parameterless result.
                Return New JobHelperResult
            End If

            ' Eight columns: line type, last pallet, the storage period from and to, and the first
            ' asset storage date (three Format.Date columns), then quantity and two Money2DP
            ' prices.
            Dim model As New CSVExportModel With
                    {
                        .OutputFilename = filename,
                        .DataSource = cache.Data,
                        .Columns = New List(Of CSVColumn)({
                            New CSVColumn With
                                {
                                    .Caption = "Line Type",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.INVOICELINETYPENAME
                                },
                            New CSVColumn With
                                {
                                    .Caption = "Last Pallet",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.LASTSTOCKLOCATIONNAME
                                },
                                New CSVColumn With
                                {
                                    .Caption = "Storage Period From",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.FROMDATE,
                                    .Format = Constant.Constants.Format.Date
                                },
                                New CSVColumn With
                                {
                                    .Caption = "Storage Period To",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.TODATE,
                                    .Format = Constant.Constants.Format.Date
                                },
                                New CSVColumn With
                                {
                                    .Caption = "First Asset Storage Date",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.COMPOSITESTARTDATE,
                                    .Format = Constant.Constants.Format.Date
                                },
                       New CSVColumn With
                                {
                                    .Caption = "Quantity",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.ITEMQTY
                                },
                           New CSVColumn With
                                {
                                    .Caption = "Item Price",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.CLIENTPRICE,
                                    .Format = Constant.Constants.Format.Money2DP
                                },
                           New CSVColumn With
                                {
                                    .Caption = "Total Price",
                                    .FieldName = DAL.Silos.ClientInvoiceLine_PalletStorage.Fields.LINEPRICEEXCVAT,
                                    .Format = Constant.Constants.Format.Money2DP
                                }
                         })
                    }

            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' False leads to the error return.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Pallet Storage Report:" &
                    $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' Success returns the path with no critical error.
            Return New JobHelperResult(criticalErrorMessage:=Nothing, report.FileFullName)


        End Function

End Class
End Namespace
