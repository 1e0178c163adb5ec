Imports GALROREN.Common.DAL
Imports APSV
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures

Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Helpers.CSVExportHelper

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

        ''' <summary>
        ''' Writes the monthly fee lines of one client invoice to a CSV file named after the invoice
        ''' reference. It returns the written file's full path on success. Any lookup or export
        ''' failure returns an error result. When the invoice has no monthly fee lines, it returns
        ''' the parameterless result.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_MonthlyFee(clientInvoiceID As Integer,
                                      Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice header is read only to get INVOICEREF for the file name. The line data
            ' comes from a separate call further down.
            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' Rows(0) is read next, so the header must pass the single-row check first.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The name must be built before cache is reassigned, because the header row can't be
            ' reached after that. For example, a reference of INV1001 gives "INV1001 Monthly Fee
            ' Breakdown Report.csv". A null reference interpolates as empty, so the name then
            ' starts with a space.
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Monthly Fee Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_MonthlyFee.Get(clientInvoiceID)

            ' This failure is for the line query, not the header, but it returns the same kind of
            ' error result.
            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' Having no lines is not an error. No message and no path are passed, and the export
            ' is never reached, so no CSV is written.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Every FieldName comes from ClientInvoiceLine_MonthlyFee.Fields, the same silo that
            ' filled DataSource. A field from another silo could name a column this table does not
            ' have. Dates use Format.Date, money uses Format.Money2DP, and quantities are left
            ' unformatted.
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


            ' A new helper is built for each export, and it holds the error text and written path
            ' that are read below.
            Dim report As New CSVExportHelper.CSVExportHelper(model)

            ' openFileInExcel is passed through unchanged. On failure, the helper's own
            ' ErrorMessage is appended after a blank line, so the caller sees both which report
            ' failed and why.
            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Monthly Fee Report:" &
                    $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            ' No error text is passed on success. The second argument carries report.FileFullName,
            ' the path the helper reported.
            Return New JobHelperResult(Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' This follows the same steps and result rules as the monthly fee export, using the tonne
        ''' destroyed line data. It adds a Certificate of Destruction column after Line Type. The
        ''' file name and error text say KG Destroyed, so callers looking for the file must use that
        ''' wording.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_TonneDestroyed(clientInvoiceID As Integer,
                                     Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' The header must be a single row because Rows(0) is read on the next line.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The name is fixed here, before cache is replaced by the line data.
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} KG Destroyed Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_TonneDestroyed.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' An invoice without destroyed lines returns the parameterless result and writes no
            ' file.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Field names must come from ClientInvoiceLine_TonneDestroyed.Fields to match the data
            ' source set here.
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

            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the KG Destroyed Report:" &
                        $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            Return New JobHelperResult(Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' This follows the same steps and result rules for cost plus transport lines. It adds
        ''' consignment order, dispatch order and dispatch load columns between Line Type and Date.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_CostPlusTransport(clientInvoiceID As Integer,
                                           Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' The header must be a single row before Rows(0) is used for the file name.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The name is fixed here, before cache is replaced by the line data.
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Cost Plus Transport Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_CostPlusTransport.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' No transport lines means no file and no error.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Item Price here comes from ITEMCOST, not CLIENTPRICE as in the other breakdowns.
            ' Total Price still comes from LINEPRICEEXCVAT.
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

            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Cost Plus Transport Report:" &
                                           $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            Return New JobHelperResult(Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' This follows the same steps and result rules for asset storage lines. It is the widest
        ''' report, keyed by asset serial number.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_AssetStorage(clientInvoiceID As Integer,
                                           Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' The header must be a single row before Rows(0) is used for the file name.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The name is fixed here, before cache is replaced by the line data.
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Asset Storage Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_AssetStorage.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' No asset storage lines means no file and no error.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Two date ranges are exported side by side. FROMDATE and TODATE are captioned as the
            ' storage period. COMPOSITESTARTDATE and COMPOSITEENDDATE are captioned as the asset's
            ' stored dates. NOOFDAYS is left unformatted. The two flag columns set IsBoolean
            ' together with the YesNo format.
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

            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Asset Storage Report:" &
                        $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            Return New JobHelperResult(Nothing, report.FileFullName)


        End Function


        ''' <summary>
        ''' This follows the same steps and result rules for pallet storage lines. Only
        ''' COMPOSITESTARTDATE is exported here, captioned First Asset Storage Date. No composite
        ''' end date is included.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_PalletStorage(clientInvoiceID As Integer,
                                   Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim cache As CacheItem = DataLayer.ClientInvoice.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' The header must be a single row before Rows(0) is used for the file name.
            If Not cache.IsSingleRow Then
                Return New JobHelperResult(cache.SingleRowDataErrorMessage)
            End If

            ' The name is fixed here, before cache is replaced by the line data.
            Dim filename = $"{cache.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Pallet Storage Breakdown Report.csv"

            ' get the data
            cache = DataLayer.ClientInvoiceLine_PalletStorage.Get(clientInvoiceID)

            If Not cache.Success Then
                Return New JobHelperResult(cache.ExtendedErrorMessage)
            End If

            ' No pallet storage lines means no file and no error.
            If GeneralHelpers.IsEmpty(cache.Data) Then
                Return New JobHelperResult
            End If

            ' Field names must come from ClientInvoiceLine_PalletStorage.Fields to match the data
            ' source set here.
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

            If Not report.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult(
                    $"{"An error occurred while"} exporting the Pallet Storage Report:" &
                    $"{vbCrLf}{vbCrLf}{report.ErrorMessage}")
            End If

            Return New JobHelperResult(Nothing, report.FileFullName)


        End Function

    End Class

End Namespace
