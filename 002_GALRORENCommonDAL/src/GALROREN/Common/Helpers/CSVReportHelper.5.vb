Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

#Region " Sales Order Line Reports "

        ''' <summary>
        ''' Exports the per-operative summary for dateFrom to dateTo as CSV. There are three
        ''' outcomes: a failure sets a message and no path; no rows sets neither, and no file is
        ''' written; success sets the path. The nullable IDs are passed to the data layer unchanged.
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

            ' The file name is built from the range with day, abbreviated month and four-digit
            ' year. The month abbreviation follows the current culture.
            Dim fileName = $"Operative Activity Summary Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"
            ' These arguments are positional and in a different order from this method's
            ' parameters. All six filters are Integer?, so a swap still compiles but filters on
            ' the wrong field.
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.Get( _
                                        dateFrom, dateTo, assetModelID, assetTypeID, _
                                        consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' A failed query returns its extended error message before any file is touched.
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, False)

            ElseIf IsEmpty(result.Data) Then
                ' No rows means no file and no message. Callers tell this apart from a failure
                ' only by the missing message, and from success only by the missing path.
                Return New Structures.JobHelperResult(Nothing, Nothing, False)
            End If

            ' Assigned in each branch below. Each branch exports and returns on its own, so
            ' nothing runs after the If.
            Dim csvModel As CSVExportModel
            Dim exportHelper As CSVExportHelper.CSVExportHelper

            ' Only the GALROREN instance gets the test-stage and Destroyed columns. Every other
            ' instance stops at Dispatch Pick Assets. The first eight columns are identical and in
            ' the same order in both branches, so an edit to one must be repeated in the other.
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.GALROREN Then
                ' Each two-part caption embeds CR LF to split the header over two lines. Processed
                ' Date is the only column given an explicit format; the counts use the helper's
                ' default.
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
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' ExportCSVFile returns False on failure and leaves the reason in ErrorMessage on
                ' the same instance.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    ' The helper's reason follows a blank line after the report-specific heading.
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Summary Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' FileFullName is the path the helper wrote, returned instead of fileName, which
                ' holds only the name.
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
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' Failure handling matches the GALROREN branch, with the same heading text.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Summary Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' Returns the written path, not the bare file name.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)

            End If

        End Function

        ''' <summary>
        ''' Exports the detail report, which adds client, asset type, model, service type and
        ''' service contract columns to the operative columns. The result follows the summary's
        ''' rules: message on failure, neither value when there are no rows, path on success.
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

            ' Same name pattern as the summary, with "Detail" in place of "Summary".
            Dim fileName = $"Operative Activity Detail Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"
            ' Same positional order as the summary query; a swap among the Integer? filters
            ' compiles unnoticed.
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.Get( _
                                        dateFrom, dateTo, assetModelID, assetTypeID, _
                                        consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' The data layer's extended error message is returned as is, and no export is
            ' attempted.
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, False)

            ElseIf IsEmpty(result.Data) Then
                ' Empty data returns no message and no path, the same as the summary export, so no
                ' file is created.
                Return New Structures.JobHelperResult(Nothing, Nothing, False)

            End If

            ' Assigned in one branch only; each branch returns before the End If.
            Dim csvModel As CSVExportModel
            Dim exportHelper As CSVExportHelper.CSVExportHelper

            ' The first fifteen columns, up to Dispatch Pick Assets, are the same in both branches
            ' and must stay in step.
            If APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.GALROREN Then
                ' For the same captions, this list uses different field names from the summary
                ' list. Caps Applied reads NOOFCAPSCOUNT and Dispatch Pick reads
                ' DISPATCHORDERPICKCOUNT, so a column copied between the two reports needs its
                ' field changed. Each test stage has four outcome columns followed by its
                ' Processed column. The Cleaning group reads the PAINTCHECK fields.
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
                exportHelper = New CSVExportHelper.CSVExportHelper(csvModel)
                ' False from ExportCSVFile means ErrorMessage holds the reason and no path is
                ' returned.
                If Not exportHelper.ExportCSVFile(openFileInExcel) Then
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Detail Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' The full path from the helper is returned, not fileName.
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
                    Return New Structures.JobHelperResult($"An error occurred while exporting the Operative Activity Detail Report:{vbCrLf}{vbCrLf}{exportHelper.ErrorMessage}", Nothing, False)
                End If

                ' On success only the path is set.
                Return New Structures.JobHelperResult(Nothing, exportHelper.FileFullName, False)
            End If

        End Function

#End Region

    End Class
End Namespace
