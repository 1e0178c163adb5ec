' Builds a single-grid review report of asset repatriation decisions on sales order lines,
' filtered by up to ten criteria. The constructor copies the criteria into read-only fields and
' passes them all in one call to the data layer. It throws if that call reports failure, so a
' constructed Report holds successful data. GenerateReport creates an A4 landscape report over the
' fetched data, stores it in _report, and then calls the grid helper. The helper depends on
' _report already existing, because it reads the report's page type and appends its section to it.
' The grid has eighteen columns, mostly text, with three order numbers formatted as whole numbers.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.RepatAssetDecisionReview.Excel

    Public Class Report

        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Only GenerateReport writes this and the grid helper reads it, so the helper must run
        ''' after the report is created.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        'The Report Function Parameters
        Private ReadOnly _ownerClientID As Integer?
        ''' <summary>
        ''' These nullable filters may be Nothing; whatever they hold, Nothing included, is
        ''' forwarded unchanged to the data-layer query.
        ''' </summary>
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _compositeRepatAssetDecisionID As Integer?
        Private ReadOnly _compositeRepatAssetDecisionByUID As Integer?
        Private ReadOnly _compositeRepatAssetDecisionDate As Date?
        ''' <summary>
        ''' Unlike the other ID and date filters, this flag is a plain Boolean, so the query always
        ''' receives True or False and never an absent value.
        ''' </summary>
        Private ReadOnly _isCompositeLastRepatAssetDecision As Boolean
        Private ReadOnly _assetModelID As Integer?
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _assetStatusID As Integer?
        ''' <summary>
        ''' As a String the serial number may also be Nothing; it is passed to the query with no
        ''' trimming or checks.
        ''' </summary>
        Private ReadOnly _assetSerialNo As String


        'The Report Cache Items
        Private ReadOnly _salesOrderLine_RepatAssetDecisionReviewListCacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' DocumentFileName returns this as the name of the produced document; nothing in this
        ''' class changes it.
        ''' </summary>
        Private _DocumentFileName As String = "Repat Decision Review Report"
        Public ReadOnly Property DocumentFileName() As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        ''' <summary>
        ''' The order of these parameters differs from the order the data-layer Get call takes them,
        ''' so when editing, match arguments to that call by its own positions, not by this list.
        ''' </summary>
        Public Sub New(OwnerClientID As Integer?, AssetTypeID As Integer?, CompositeRepatAssetDecisionID As Integer?,
                       CompositeRepatAssetDecisionByUID As Integer?, CompositeRepatAssetDecisionDate As Date?, IsCompositeLastRepatAssetDecision As Boolean,
                       AssetModelID As Integer?, LocationID As Integer?, AssetStatusID As Integer?, AssetSerialNo As String)

            'Populate the Function Parameters
            _ownerClientID = OwnerClientID
            _assetTypeID = AssetTypeID
            _compositeRepatAssetDecisionID = CompositeRepatAssetDecisionID
            _compositeRepatAssetDecisionByUID = CompositeRepatAssetDecisionByUID
            _compositeRepatAssetDecisionDate = CompositeRepatAssetDecisionDate
            _isCompositeLastRepatAssetDecision = IsCompositeLastRepatAssetDecision
            _assetModelID = AssetModelID
            _locationID = LocationID
            _assetStatusID = AssetStatusID
            ' The query below reads the fields, not the parameters, so every assignment must come
            ' before it.
            _assetSerialNo = AssetSerialNo

            'Get the Report Data
            _salesOrderLine_RepatAssetDecisionReviewListCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.Get(_assetModelID, _assetSerialNo, _assetStatusID, _assetTypeID,
                                                                                                                                            _compositeRepatAssetDecisionByUID, _compositeRepatAssetDecisionDate, _compositeRepatAssetDecisionID,
                                                                                                                                            _isCompositeLastRepatAssetDecision, _locationID, _ownerClientID)
            ' Throwing stops construction, so callers get either a Report with usable data or a
            ' CacheItemException carrying the failed cache item.
            If _salesOrderLine_RepatAssetDecisionReviewListCacheItem.Success = False Then Throw New CacheItemException(_salesOrderLine_RepatAssetDecisionReviewListCacheItem, False, False)

        End Sub

        ''' <summary>
        ''' Each call builds a fresh report over the same cached data, so repeated calls do not pile
        ''' sections onto one report.
        ''' </summary>
        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            'Create the Report
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _salesOrderLine_RepatAssetDecisionReviewListCacheItem.Data)

            ' This must follow the assignment above, since the helper reads _report.PageType and
            ' adds its section to _report.
            SalesOrderLine_RepatAssetDecisionReviewListGrid()

            Return _report

        End Function

        ''' <summary>
        ''' Builds the grid from the same data the report was created with and then adds eighteen
        ''' columns: twelve at width 150, three at 90 and three at 60, which gives 1800 + 270 + 180
        ''' = 2250 in total.
        ''' </summary>
        Private Sub SalesOrderLine_RepatAssetDecisionReviewListGrid()

            'Create the Report Section
            Dim DataSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _salesOrderLine_RepatAssetDecisionReviewListCacheItem.Data,
                                                                              RalnoRo.Reporting.Constants.AbstractBorderType.None, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

            'Add the Columns
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETSERIALNO,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Serial No", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The location and owner names follow the serial number, each as a left-aligned text
            ' column of width 150.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.LOCATIONNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Location", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.OWNERCLIENTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Owner", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SHORTREPATASSETACTIONTEXT,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Action Text", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The composite decision name appears here, while its text field is shown further
            ' along under the "Repat Decision By" header.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Repat Decision", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' vbNewLine inside the header text breaks it over two lines, here "Check In" above
            ' "Status"; the value comes from the match type name field.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETMATCHTYPENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Check In" & vbNewLine & "Status", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETSTATUSNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Asset Status", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The consignment client header is split over two lines in the same way, which keeps a
            ' 150-wide column from needing a long single-line caption.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.CONSIGNMENTCLIENTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Consignment" & vbNewLine & "Client", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SERVICECONTRACTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Service Contract", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' Order numbers are masked, centred columns using the standard "{0:f0}" format with
            ' zero decimals, so a stored 1024.0 shows as 1024, in a narrow width of 60.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SALESORDERNO,
                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Consignment" & vbNewLine & "Order", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The transfer-from and transfer-to order columns copy the consignment order column's
            ' type, format, alignment and width, so the three order numbers look the same.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.TRANSFERFROMSALESORDERNO,
                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Transfer From" & vbNewLine & "Consignment", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.TRANSFERTOSALESORDERNO,
                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Transfer To" & vbNewLine & "Consignment", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)


            ' Asset type is given 90, narrower than the 150 of the model and manufacturer name
            ' columns that follow it.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETTYPENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETMODELNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Model", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.MANUFACTURERNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Manufacturer", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)


            ' Badge and label each show a client name from their own field, apart from the owner
            ' and consignment client columns.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.BADGECLIENTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Badge", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.LABELCLIENTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Label", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The "Repat Decision By" header sits over the composite decision text field, in a
            ' 90-wide column that closes the grid.
            DataSection.AddColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONTEXT,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Repat Decision By", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The section becomes part of the report only here, followed by a short spacer;
            ' columns added after this line would not pass through this helper.
            _report.AddSection(DataSection, RalnoRo.Reporting.Constants.SpacerType.Short)

        End Sub

    End Class

End Namespace
