Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

        ''' <summary>
        ''' Exports operative processing activity between dateFrom and dateTo as CSV. The optional
        ''' filters are Integer? and are handed to the listing call in a different order from this
        ''' signature (model, type, client, user, contract, role). A swap there still compiles, so
        ''' match them by name. The dispatch address column sets NewLineReplacement to Comma, so a
        ''' multi-line address becomes one line in its cell. Only the dispatch date and processing
        ''' date/time columns set a Format.
        ''' </summary>
        Public Shared Function ExportSalesOrderLine_OperativeProcessing(ByVal consignmentClientID As Integer?,
                                                                        ByVal dateFrom As Date,
                                                                        ByVal dateTo As Date, ByVal processedByUID As Integer?, ByVal userRoleID As Integer?, ByVal serviceContractID As Integer?, ByVal assetTypeID As Integer?, ByVal assetModelID As Integer?, Optional ByVal openFileInExcel As Boolean = False) _
                                                                        As Structures.JobHelperResult
            ' The date range is part of the file name, formatted as two-digit day, abbreviated
            ' month and four-digit year. The interpolation uses the current culture, so month
            ' names follow the machine's settings. Two exports of the same range produce the same
            ' name.
            Dim fileName = $"Operative Activity Breakdown Report ({dateFrom:dd MMM yyyy} - {dateTo:dd MMM yyyy}).csv"

            'do a listing
            Dim result = APSV.DataLayer.SalesOrderLine_OperativeProcessingList.Get(dateFrom, dateTo, assetModelID, assetTypeID, consignmentClientID, processedByUID, serviceContractID, userRoleID)

            ' A failed listing stops here and passes the data layer's message through unchanged.
            ' No export is attempted.
            If Not result.Success Then
                Return New Structures.JobHelperResult(extendedErrorMessage:=result.ExtendedErrorMessage)
            End If

            ' No rows is not an error. The result is built with neither an output file nor an
            ' error message, so callers must treat that as "nothing to export" rather than as a
            ' failure. No file is written.
            If GeneralHelpers.IsEmpty(result.Data) Then
                ' Returned before any export model is built, so an empty range never creates an
                ' empty CSV or opens a spreadsheet.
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
            ' ExportCSVFile returns False on failure and leaves the reason in ErrorMessage. That
            ' reason is appended after a blank line so it stands apart from the report name. On
            ' success, FileFullName is the path handed back to the caller. openFileInExcel only
            ' controls whether the finished file is opened.
            If Not exporter.ExportCSVFile(openFileInExcel) Then

                'error in CSV Export
                Return New Structures.JobHelperResult(extendedErrorMessage:=$"{"An error occurred while"} exporting the Operative Activity Breakdown Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

            Else

                'return file location
                Return New Structures.JobHelperResult(outputFile:=exporter.FileFullName)

            End If


        End Function

        ''' <summary>
        ''' Exports the filtered asset stock list as CSV. Every filter is passed straight to the
        ''' listing call, which takes them in a different order from this signature. Most are
        ''' Integer?, so putting one in the wrong position still compiles and silently filters on
        ''' the wrong field. Check each argument by name when adding or moving a filter. IsInStorage
        ''' and IsNotInStorage are separate flags and go through unchanged.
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
            ' Unlike the activity report, this name is fixed. Every export uses the same file name
            ' regardless of the filters applied.
            Dim fileName = "Asset List Report.csv"

            'do a listing
            Dim result = APSV.DataLayer.Asset_Export.Get(DeliveryFromDate, DeliveryToDate, AssetModelID, AssetSerialNo, AssetTypeID, BadgeClientID, ConsignmentClientID, FilterAssetStatusID, FilterServiceTypeID, IsInStorage, IsNotInStorage, LabelClientID, ManufacturerID, ManufactureYear, SalesOrderID, ServiceContractID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, LocationID, FilterAssetMatchTypeID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)

            ' A failed listing returns its own message and skips the export entirely.
            If Not result.Success Then
                Return New Structures.JobHelperResult(extendedErrorMessage:=result.ExtendedErrorMessage)
            End If

            ' As with the activity report, an empty listing returns a result with no output file
            ' and no error, and no file is written.
            If GeneralHelpers.IsEmpty(result.Data) Then
                ' Returned before the instance check, so an empty listing behaves the same in
                ' every installation.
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
                ' On failure, the exporter's ErrorMessage follows the report name after a blank
                ' line. On success, the caller gets the full path of the written file.
                If Not exporter.ExportCSVFile(openFileInExcel) Then

                    'error in CSV Export
                    Return New Structures.JobHelperResult(extendedErrorMessage:=$"{"An error occurred while"} exporting the Asset List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

                Else

                    'return file location
                    Return New Structures.JobHelperResult(outputFile:=exporter.FileFullName)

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
                    Return New Structures.JobHelperResult(extendedErrorMessage:=$"{"An error occurred while"} exporting the Asset List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}")

                Else

                    'return file location
                    Return New Structures.JobHelperResult(outputFile:=exporter.FileFullName)

                End If
            End If
        End Function

    End Class

End Namespace
