Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers
Partial Public Class CSVReportHelper

#Region "Summary Report"
    ''' <summary>
    ''' Builds the per-model Client Processing Report for one client and date range. The result
    ''' carries an error message on failure, or the exported file's full path on success. When there
    ''' are no rows, the result is constructed from Nothing alone, so no file is written and no path
    ''' comes back.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_ProcessingSummary(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                  Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                  Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) _
                                                                  As JobHelperResult
        ' The client is looked up first because its name goes into the output filename. A failed
        ' lookup returns before the summary query runs.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If
        ' A successful lookup must hold at least one row, or Rows(0) throws. Field(Of String)
        ' turns a DBNull name into Nothing, which then interpolates as an empty string in the
        ' filename.
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        ' "dd MMM yyyy" gives a two-digit day, the current culture's abbreviated month name and a
        ' four-digit year, so day 5 renders as "05". The client name is placed in the filename
        ' exactly as stored.
        Dim filename = $"{clientName} Client Processing Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' The filters go to the data layer as model, type, client, contract, service type, which
        ' is not this method's parameter order. All five are Int32?, so swapping two of them still
        ' compiles and silently filters on the wrong field.
        Dim summaryCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingSummaryList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
        If Not summaryCacheItem.Success Then
            Return New JobHelperResult(summaryCacheItem.ExtendedErrorMessage)
        End If

        ' An empty result is treated as "nothing to export", not as an error, so no error text is
        ' set.
        If GeneralHelpers.IsEmpty(summaryCacheItem.Data) Then
            Return New JobHelperResult(Nothing)
        End If

        ' Each caption embeds vbCrLf to split the group heading (e.g. "Visual Test") from the
        ' measure below it. Every FieldName must exist in the summary list's columns.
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

        ' The export writes the file and, when openFileInExcel is True, opens it. False means
        ' failure, and the helper's ErrorMessage then holds the reason.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            ' The report name comes first, then a blank line, then the helper's message. This lets
            ' the caller show the text as is.
            Dim errorMessage = $"An error occurred while exporting the Client Processing Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        ' FileFullName is read only after a successful export, so the path returned always refers
        ' to a written file.
        Return New JobHelperResult(Nothing, csvHelper.FileFullName)
    End Function

    ''' <summary>
    ''' Builds the per-asset Scan &amp; Sortation Breakdown for one client and date range. It uses
    ''' the same lookup, empty-data and result rules as the processing summary.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_CheckedInBreakdown(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                    Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                    Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) _
                                                                    As JobHelperResult
        ' The client name is needed for the filename, so a failed lookup ends the export before
        ' any breakdown query.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If
        ' As in the summary, this assumes a successful lookup holds at least one row. A DBNull
        ' name becomes Nothing and shows up as an empty string in the filename.
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        Dim filename = $"{clientName} Client Scan & Sortation Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' The argument order here is the data layer's (model, type, client, contract, service
        ' type), not this method's. The same mix-up risk applies, since every filter is Int32?.
        Dim checkedInCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingCheckedInList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)

        If Not checkedInCacheItem.Success Then
            Return New JobHelperResult(checkedInCacheItem.ExtendedErrorMessage)
        End If

        ' With no checked-in rows, no file is produced and the result carries neither an error nor
        ' a path.
        If GeneralHelpers.IsEmpty(checkedInCacheItem.Data) Then
            Return New JobHelperResult(Nothing)
        End If

        ' Both date fields use Constants.Format.Date, so check-in and arrival dates print in one
        ' shared format. The chargeable flag is marked IsBoolean so the YesNull format is applied
        ' to a boolean value.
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

        ' Failure is signalled only by the False return. The file path is taken only when the
        ' export succeeds.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            Dim errorMessage = $"An error occurred while exporting the Client Scan & Sortation Breakdown Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        Return New JobHelperResult(Nothing, csvHelper.FileFullName)
    End Function

    ''' <summary>
    ''' Builds the per-asset Check In Photo Breakdown for one client and date range. It follows the
    ''' same lookup, empty-data and result rules as the other two reports.
    ''' </summary>
    Public Shared Function ExportSalesOrderLine_CheckInPhotoBreakdown(ByVal consignmentClientID As Int32?, ByVal dateFrom As Date, ByVal dateTo As Date,
                                                                      Optional ByVal serviceTypeID As Int32? = Nothing, Optional ByVal serviceContractID As Int32? = Nothing,
                                                                      Optional ByVal assetTypeID As Int32? = Nothing, Optional ByVal assetModelID As Int32? = Nothing, Optional ByVal openFileInExcel As Boolean = False) As JobHelperResult
        ' A failed client lookup returns its error before the photo list is queried.
        Dim clientCacheItem = RENNONOR.DataLayer.Client.Get(consignmentClientID)
        If Not clientCacheItem.Success Then
            Return New JobHelperResult(clientCacheItem.ExtendedErrorMessage)
        End If

        ' This assumes a successful lookup holds at least one row. A DBNull name becomes Nothing
        ' and leaves the name part of the filename empty.
        Dim clientName As String = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
        Dim filename = $"{clientName} Client Check In Photo Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

        ' The filters again follow the data layer's order (model, type, client, contract, service
        ' type), not the parameter order above.
        Dim checkInPhotoCacheItem = RENNONOR.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, serviceContractID, serviceTypeID)
        If Not checkInPhotoCacheItem.Success Then
            Return New JobHelperResult(checkInPhotoCacheItem.ExtendedErrorMessage)
        End If

        ' With no photo rows, no file is written and the result holds no error text.
        If GeneralHelpers.IsEmpty(checkInPhotoCacheItem.Data) Then
            Return New JobHelperResult(Nothing)
        End If

        ' The photo date is the only formatted column and uses the same Constants.Format.Date as
        ' the check-in breakdown's date columns.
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

        ' If openFileInExcel is True, a successful export also opens the file. On failure, the
        ' message below wraps the helper's ErrorMessage.
        If Not csvHelper.ExportCSVFile(openFileInExcel) Then
            Dim errorMessage = $"An error occurred while exporting the Client Check In Photo Breakdown Report:{vbCrLf}{vbCrLf}{csvHelper.ErrorMessage}"
            Return New JobHelperResult(errorMessage)
        End If

        Return New JobHelperResult(Nothing, csvHelper.FileFullName)
    End Function
#End Region

End Class
End Namespace
