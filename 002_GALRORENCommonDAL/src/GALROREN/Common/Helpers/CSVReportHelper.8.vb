Imports GALROREN.Common.DAL
Imports GALROREN.Common
Imports GALROREN.Common.Interface.DataTypes
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Resources

Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Helpers.CSVExportHelper
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Interface
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

        ''' <summary>
        ''' Exports Stock Location Movement list data to csv
        ''' </summary>
        Public Shared Function ExportStockLocationMovement_List(MovementTypeID As Integer?, ItemStockLocationTypeID As Integer?, FromLocationID As Integer?, FromStockLocationStockLocationID As Integer?, FromHandlingUnitStockLocationName As String, ToLocationID As Integer?, ToStockLocationStockLocationID As Integer?, ToHandlingUnitStockLocationName As String, ItemStockLocationName As String, PickListRef As String, StocktakeRef As String, DispatchOrderNo As Integer?, ConsignmentClientID As Integer?, StockCageOwnerClientID As Integer?, IsInternal As Boolean, AddedByUID As Integer?, AddedFromDate As DateTime?, AddedToDate As DateTime?, Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' Unlike the other reports, this name carries no date, so every export of this report
            ' uses the same file name.
            Dim FileName = "Stock Item Movement List Report.csv"

            ' Arguments are passed by position in the data layer's order, not this method's
            ' parameter order. Many of them are adjacent Integer? or String values, so a swapped
            ' pair still compiles and silently filters on the wrong field.
            Dim CacheItem = APSV.DataLayer.StockLocationMovement_ReportList.Get(AddedFromDate, AddedToDate, AddedByUID, ConsignmentClientID, DispatchOrderNo, FromHandlingUnitStockLocationName, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationName, ItemStockLocationTypeID, MovementTypeID, PickListRef, StockCageOwnerClientID, StocktakeRef, ToHandlingUnitStockLocationName, ToLocationID, ToStockLocationStockLocationID)

            ' A failed query returns ExtendedErrorMessage before the data is inspected, so an
            ' empty-data check never masks an error.
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            ' An empty result returns a JobHelperResult built with no message and no path, and no
            ' file is written. Callers must treat this as "nothing to export", which is distinct
            ' from both failure and success.
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' ForceStringInExcel is not set here, so the export model's default applies. The other
            ' reports, apart from the asset activity breakdown, set it to False explicitly.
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
            ' ErrorMessage and FileFullName are read back from this same instance after
            ' ExportCSVFile, so the call must run before either property is used.
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                ' The helper's own ErrorMessage follows a blank line, so callers get the report
                ' name and the underlying cause in one string.
                Return New JobHelperResult($"{"An error occurred while"} exporting the Stock Item Movement List Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                ' On success the message slot is Nothing and the second argument carries the saved
                ' file's full path. This is the only path that returns a file name.
                Return New JobHelperResult(Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' Exports every row returned by CalcInStockAsset with no filter. It returns an error
        ''' message, an empty result when there are no rows, or the saved file's path.
        ''' </summary>
        Public Shared Function ExportInStockAsset_List(Optional openFileInExcel As Boolean = False) As JobHelperResult
            ' "dd MMMM yyyy" writes a two-digit day, the full month name and a four-digit year.
            ' The month name follows the current culture. Two runs on the same system date produce
            ' the same file name.
            Dim FileName = $"In Stock Asset List Report - {APSV.SysDate:dd MMMM yyyy}.csv"

            Dim CacheItem = APSV.DataLayer.CalcInStockAsset.Get
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' ForceStringInExcel is False, so values are exported without being forced to text in
            ' Excel.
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
            Dim objCsvExportHelper As New CSVExportHelper.CSVExportHelper(exportModel)
            If Not objCsvExportHelper.ExportCSVFile(openFileInExcel) Then
                Return New JobHelperResult($"{"An error occurred while"} exporting the InStock Asset List Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                Return New JobHelperResult(Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' Exports all asset events and names the file after the configured ASSETEVENTTODATETIME.
        ''' Config is read first, so a config failure stops the export before any event data is
        ''' fetched.
        ''' </summary>
        Public Shared Function ExportAssetEvent(Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim cItemConfig = APSV.DataLayer.Config.Get()
            If Not cItemConfig.Success Then Return New JobHelperResult(cItemConfig.ExtendedErrorMessage)
            ' The config row must be unique, because its ASSETEVENTTODATETIME supplies the file
            ' name's timestamp. The data query below is not run unless this passes.
            If Not cItemConfig.IsSingleRow Then Return New JobHelperResult(cItemConfig.SingleRowDataErrorMessage)

            ' Rows(0) is only read after the single-row check above has passed. Field(Of Date) is
            ' non-nullable, so a DBNull in ASSETEVENTTODATETIME throws here rather than returning
            ' an error result. The time part is written as "HH mm" with a space, since a colon is
            ' not allowed in a Windows file name.
            Dim FileName = $"Asset Events Report - {DirectCast(cItemConfig.Data.Rows(0), DataRow).Field(Of Date)(DAL.Silos.Config.Fields.ASSETEVENTTODATETIME):dd MMMM yyyy HH mm}.csv"

            ' This query takes no arguments. The timestamp in the file name comes only from the
            ' config row read above, not from this result.
            Dim CacheItem = APSV.DataLayer.AssetEvent.Get
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' ForceStringInExcel is False here as well, matching the in-stock and invoiceable
            ' activity reports.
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
                Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Events Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                Return New JobHelperResult(Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

        ''' <summary>
        ''' ProcessedDate may be Nothing and is passed through unchanged. The file name uses
        ''' APSV.SysDate, not ProcessedDate, so the name shows the export day rather than the day
        ''' that was queried.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_ReportList(ProcessedDate? As DateTime, Optional openFileInExcel As Boolean = False) As JobHelperResult

            Dim FileName = $"Invoiceable Activity Report - {APSV.SysDate:dd MMMM yyyy}.csv"

            Dim CacheItem = APSV.DataLayer.ClientInvoiceLine_ReportList.Get(ProcessedDate)

            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' ForceStringInExcel is False, as in the in-stock and asset event reports.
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
                Return New JobHelperResult($"{"An error occurred while"} exporting the Invoiceable Activity Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                Return New JobHelperResult(Nothing, objCsvExportHelper.FileFullName)
            End If
        End Function

        ''' <summary>
        ''' Exports the asset activity breakdown for one client invoice. The same clientInvoiceID is
        ''' used both for the invoice row that supplies the file name and for the activity lines.
        ''' </summary>
        Public Shared Function ExportClientInvoiceLine_AssetActivity(clientInvoiceID As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The invoice header is fetched before the lines, so an unknown or duplicated invoice
            ' returns its error without querying any activity.
            Dim cItemInvoice = APSV.DataLayer.ClientInvoice.Get(clientInvoiceID)
            If Not cItemInvoice.Success Then Return New JobHelperResult(cItemInvoice.ExtendedErrorMessage)
            ' The invoice must resolve to exactly one row, because the file name is taken from
            ' Rows(0) below. Zero or several rows return SingleRowDataErrorMessage.
            If Not cItemInvoice.IsSingleRow Then Return New JobHelperResult(cItemInvoice.SingleRowDataErrorMessage)

            ' Field(Of String) gives Nothing for a DBNull INVOICEREF. In that case the
            ' interpolated name starts with the space before "Asset Activity Breakdown
            ' Report.csv".
            Dim FileName = $"{DirectCast(cItemInvoice.Data.Rows(0), DataRow).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)} Asset Activity Breakdown Report.csv"

            ' Uses the same clientInvoiceID as the header lookup, so the file name and its
            ' contents always refer to one invoice.
            Dim CacheItem = APSV.DataLayer.ClientInvoiceLine_AssetActivity.Get(clientInvoiceID)
            If Not CacheItem.Success Then
                Return New JobHelperResult(CacheItem.ExtendedErrorMessage)
            End If

            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
                Return New JobHelperResult
            End If

            ' This is the only report here that sets per-column Format values: Date for the
            ' processed date and Money2DP for both price columns. All other columns keep the
            ' helper's default formatting.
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
                Return New JobHelperResult($"{"An error occurred while"} exporting the Asset Activity Report:{vbCrLf}{vbCrLf}{objCsvExportHelper.ErrorMessage}")
            Else
                Return New JobHelperResult(Nothing, objCsvExportHelper.FileFullName)
            End If

        End Function

    End Class
End Namespace
