Imports GALROREN.Common.DAL
Imports System.Collections.Generic
Imports System.Linq
Imports GALROREN.Common.CustomExtensions
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers
    Partial Public Class CSVReportHelper

        ''' <summary>
        ''' Writes the processing failures report for one consignment client and asset type,
        ''' filtered by the remaining criteria. Returns the full path of the file written, an error
        ''' message, or neither when no rows match.
        ''' </summary>
        Public Shared Function ExportAssetServiceItem_CodeAndFailure(ProcessedFromDate? As Date, ProcessedToDate? As Date, AssetModelID? As Integer, AssetSerialNo As String, AssetTypeID? As Integer, ConsignmentClientID? As Integer, IsInStock As Boolean, ServiceContractID? As Integer, ServiceItemTypeID? As Integer, FilterAssetServiceItemStatusID? As Integer, FailureCategoryID? As Integer, IsLast As Boolean, RepairSuccessYNAnswerID? As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            ' A failed lookup returns the data layer's message and stops before the export query
            ' runs.
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' Rows(0) is read directly, so both lookups must return at least one row or this line
            ' throws. The storage exports read through SafeRows instead and get a null name.
            Dim consignmentClientName = cci.Data.Rows(0).Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            Dim assetTypeName = ati.Data.Rows(0).Field(Of String)(Silos.AssetType.Fields.ASSETTYPENAME)
            ' Each date is formatted as two-digit day, abbreviated month and four-digit year in
            ' the current culture. A null date adds nothing, so with neither date set the name
            ' ends in "( - ).csv".
            Dim exportFileName As String = $"{consignmentClientName} {assetTypeName} Processing Failures ({ProcessedFromDate:dd MMM yyyy} - {ProcessedToDate:dd MMM yyyy}).csv"

            ' Arguments are positional and several neighbouring ones are Integer?, so a swapped
            ' pair still compiles. The order follows the data layer's Get signature, not this
            ' method's parameters, and must be checked whenever either changes.
            Dim aci = APSV.DataLayer.AssetServiceItem_CodeAndFailureExport.[Get](ProcessedFromDate, ProcessedToDate, AssetModelID, AssetSerialNo, AssetTypeID, FailureCategoryID, FilterAssetServiceItemStatusID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID, ConsignmentClientID)
            If Not aci.Success Then Return New JobHelperResult(aci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' No matching rows gives no message and no file name. Callers tell "nothing to export"
            ' apart from a failure by the null message and null file name, with no file written.
            If GeneralHelpers.IsEmpty(aci.Data) Then Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)

            ' Columns appear in the file in this list order. Each FieldName must be a column of
            ' the export's data. Captions joined with vbCrLf give a two-line header cell.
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
            Dim exporter As New CSVExportHelper.CSVExportHelper(exportModel)
            ' The exporter's own message is appended after a blank line, so the caller sees which
            ' report failed and why.
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Processing Failures:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            ' On success the full path of the written file is returned so the caller can find or
            ' attach it.
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes one row per asset in storage, with its current cage and layer and the days held.
        ''' The client, type and model filters are optional.
        ''' </summary>
        Public Shared Function ExportAssetStorage(FromDate? As Date, ToDate? As Date, ConsignmentClientID? As Integer, Optional AssetTypeID? As Integer = Nothing, Optional AssetModelID? As Integer = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' SafeRows with ?. leaves the name null when the lookup returns no row. That is
            ' harmless here, because the name is only used when ConsignmentClientID has a value.
            Dim consignmentClientName = GeneralHelpers.SafeRows(cci.Data, 0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            Dim assetTypeName = GeneralHelpers.SafeRows(ati.Data, 0)?.Field(Of String)(Silos.AssetType.Fields.ASSETTYPENAME)
            ' The client prefix is added only when a client filter is given. With no client and no
            ' dates this gives "Asset Storage ( - ).csv".
            Dim exportFileName As String = $"{If(ConsignmentClientID.HasValue, consignmentClientName & " ", "")}Asset Storage ({FromDate:dd MMM yyyy} - {ToDate:dd MMM yyyy}).csv"

            ' This filter order differs from the method's parameters; it follows
            ' AssetStorage_ReportList.Get.
            Dim ai = APSV.DataLayer.AssetStorage_ReportList.Get(FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID)
            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)

            ' Only the checked-in column sets a format. Days in storage is written as the data
            ' layer returns it.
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
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Asset Storage:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function
        ''' <summary>
        ''' Writes storage totals per stock cage: the number of assets and the summed asset days.
        ''' </summary>
        Public Shared Function ExportAssetStorage_Summary(FromDate? As Date, ToDate? As Date, ConsignmentClientID? As Integer, Optional AssetTypeID? As Integer = Nothing, Optional AssetModelID? As Integer = Nothing, Optional openFileInExcel As Boolean = False) As JobHelperResult
            Dim cci = APSV.DataLayer.Client.Get(ConsignmentClientID)
            If Not cci.Success Then Return New JobHelperResult(cci.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            Dim ati = APSV.DataLayer.AssetType.Get(AssetTypeID)
            If Not ati.Success Then Return New JobHelperResult(ati.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            Dim consignmentClientName = GeneralHelpers.SafeRows(cci.Data, 0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME)
            ' Unlike the per-asset export, the summary file name carries only the client and the
            ' date range.
            Dim exportFileName As String = $"{If(ConsignmentClientID.HasValue, consignmentClientName & " ", "")}Stock Cage Storage Summary ({FromDate:dd MMM yyyy} - {ToDate:dd MMM yyyy}).csv"

            ' Filters go in the same order as the per-asset storage export, so both reports cover
            ' the same assets for the same arguments.
            Dim ai = APSV.DataLayer.AssetStorage_Summary_ReportList.Get(FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID)
            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)

            ' The rows arrive already grouped by the data layer. This list only chooses and
            ' captions the columns, and does no totalling.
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
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting Stock Cage Storage:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Writes the stock movement history filtered by any mix of the given criteria. No lookups
        ''' run first, so an unknown ID just narrows the result and is not reported as an error.
        ''' </summary>
        Public Shared Function ExportMovement_List(FromLocationID? As Integer, MovementTypeID? As Integer, ConsignmentClientID? As Integer, OwnerClientID? As Integer, DispatchOrderID? As Integer, ChargeableDispatchOrderID? As Integer, FilterFromStockLocationName As String, FilterToStockLocationName As String, FromDate? As Date, ToDate? As Date, AssetTypeID? As Integer, AssetModelID? As Integer, ModelGroupID? As Integer, ManufacturerID? As Integer, ReturnReasonID? As Integer, WorkflowTypeID? As Integer, ServiceContractID? As Integer, AssetSerialNo As String, AddedByUID? As Integer, Optional openFileInExcel As Boolean = False) As JobHelperResult

            ' The name is fixed and does not reflect the filters, so every movement export gets
            ' the same file name.
            Dim CSVFileName = "Movement List Report.csv"
            ' Arguments are positional and most are Integer?, so a mismatch still compiles. The
            ' order follows Movement_ReportList.Get, not this method's parameter list.
            Dim ai = APSV.DataLayer.Movement_ReportList.Get(FromDate, ToDate, AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, ChargeableDispatchOrderID, ConsignmentClientID, DispatchOrderID, FilterFromStockLocationName, FilterToStockLocationName, FromLocationID, ManufacturerID, MovementTypeID, OwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)

            If Not ai.Success Then Return New JobHelperResult(ai.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' As in the other exports, no rows gives neither a message nor a file name.
            If GeneralHelpers.IsEmpty(ai.Data) Then Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)

            ' Captions here are single-line, unlike the other reports, so headers stay on one
            ' line.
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
            ' The failure message names this report so it can be told apart from the other exports
            ' in the same job output.
            If Not exporter.ExportCSVFile(openFileInExcel) Then Return New JobHelperResult($"An error occurred while exporting the Movement List Report:{vbCrLf}{vbCrLf}{exporter.ErrorMessage}", Nothing, False, Nothing, Nothing)
            Return New JobHelperResult(Nothing, exporter.FileFullName, False, Nothing, Nothing)
        End Function

    End Class
End Namespace
