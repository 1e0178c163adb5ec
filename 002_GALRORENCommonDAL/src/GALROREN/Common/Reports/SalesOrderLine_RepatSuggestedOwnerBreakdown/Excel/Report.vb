' Builds an A4 landscape tabular report of repatriation sales order lines, showing each asset's
' owner or suggested owner, repatriation status, notification email times and asset details. The
' constructor stores eleven optional filters and immediately queries the data layer with them. It
' throws if that query fails, so a failed fetch surfaces when the report is constructed rather
' than when it is rendered. GenerateReport then creates the report over the fetched rows and calls
' SalesOrderLine_RepatListGrid, which appends one grid section with a fixed column layout. The
' fetched cache item is the state both steps share, and the grid step must run only after
' GenerateReport has assigned _report.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.APIServices.Classes
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_RepatSuggestedOwnerBreakdown.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Assigned only in GenerateReport, so SalesOrderLine_RepatListGrid can only work after
        ''' that assignment, because it reads the page type from this field and adds its section to
        ''' it.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        ''' <summary>
        ''' Each filter field is read only once, when the constructor forwards it to the data-layer
        ''' query, and is not used again afterwards.
        ''' </summary>
        Private _compositeOwnerClientID As Integer?
        Private _repatAssetStatusID As Integer?
        Private _returnReasonID As Integer?
        Private _assetTypeID As Integer?
        Private _modelGroupID As Integer?
        Private _assetSerialNo As String
        Private _locationID As Integer?
        Private _consignmentClientID As Integer?
        Private _salesOrderID As Integer?
        Private _destructionApprovedFromDate As Date?
        Private _destructionApprovedToDate As Date?

        ''' <summary>
        ''' Holds the query result; its Success flag is checked in the constructor, and its Data
        ''' feeds both the report and the grid section.
        ''' </summary>
        Private _salesOrderLine_RepatListCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' A fixed name handed to the reporting interface; it stays the same whichever filters are
        ''' applied.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Repatriation (Suggested Owner) Breakdown Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(CompositeOwnerClientID As Integer?, RepatAssetStatusID As Integer?, ReturnReasonID As Integer?,
                       AssetTypeID As Integer?, ModelGroupID As Integer?, AssetSerialNo As String, LocationID As Integer?,
                       ConsignmentClientID As Integer?, SalesOrderID As Integer?, DestructionApprovedFromDate As Date?,
                       DestructionApprovedToDate As Date?)
            _compositeOwnerClientID = CompositeOwnerClientID
            _repatAssetStatusID = RepatAssetStatusID
            _returnReasonID = ReturnReasonID
            _assetTypeID = AssetTypeID
            _modelGroupID = ModelGroupID
            _assetSerialNo = AssetSerialNo
            _locationID = LocationID
            _consignmentClientID = ConsignmentClientID
            _salesOrderID = SalesOrderID

            _destructionApprovedFromDate = DestructionApprovedFromDate
            _destructionApprovedToDate = DestructionApprovedToDate

            ' The argument order here differs from the constructor's parameter order: serial
            ' number first, then asset type and owner, with the two dates last. When adding a
            ' filter, match the order of the Get call, not the constructor's.
            _salesOrderLine_RepatListCacheItem =
                APSV.DataLayer.SalesOrderLine_RepatList.Get(_assetSerialNo, _assetTypeID,
                                                            _compositeOwnerClientID, _locationID, _repatAssetStatusID,
                                                            _salesOrderID, _consignmentClientID, _modelGroupID,
                                                            _returnReasonID, _destructionApprovedFromDate,
                                                            _destructionApprovedToDate)

            ' Throwing here means no Report instance can exist over a failed query, so
            ' GenerateReport and the grid builder never recheck Success.
            If Not _salesOrderLine_RepatListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_RepatListCacheItem, False, False)
        End Sub

        Public Overloads Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' The same Data is given to both the report and the grid section, so the page and the
            ' grid render the same rows.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _salesOrderLine_RepatListCacheItem.Data)

            ' Must follow the assignment above, because the grid reads _report.PageType and
            ' appends its section to _report.
            SalesOrderLine_RepatListGrid()

            Return _report
        End Function

        Private Sub SalesOrderLine_RepatListGrid()

            ' Most arguments are positional literals, flags and Nothing, with "Total" among them.
            ' Changing any of them means checking them against GridSection's parameter order.
            Dim section = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _salesOrderLine_RepatListCacheItem.Data,
                                                                         RalnoRo.Reporting.Constants.AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total",
                                                                         Nothing, Nothing, Nothing, False, Nothing, False, False)

            With section
                ' Columns appear in the output in the order the AddColumn calls are made.
                .AddColumn(SalesOrderLine_RepatList.Fields.AssetSerialNo, width:=100, caption:="Serial No")

                .AddColumn(SalesOrderLine_RepatList.Fields.LocationName, width:=90, caption:="Location")
                .AddColumn(SalesOrderLine_RepatList.Fields.StockLocationStockLocationName, width:=120, caption:="Stock Location")
                .AddColumn(SalesOrderLine_RepatList.Fields.HandlingUnitStockLocationName, width:=120, caption:="Handling Unit")
                .AddColumn(SalesOrderLine_RepatList.Fields.StockLocationName, width:=120, caption:="Stock Item Ref")

                ' vbNewLine splits a caption across two header lines; the other multi-line
                ' captions below work the same way.
                .AddColumn(SalesOrderLine_RepatList.Fields.CompositeOwnerClientName, width:=150, caption:="Owner" & vbNewLine & "(or Suggested)")

                .AddColumn(SalesOrderLine_RepatList.Fields.RepatAssetStatusName, width:=150, caption:="Repat" & vbNewLine & "Status")
                .AddColumn(SalesOrderLine_RepatList.Fields.ReturnReasonName, width:=160, caption:="Return" & vbNewLine & "Reason")

                ' This format shows a two-digit day, an abbreviated month name, a four-digit year
                ' and a 24-hour time, right-aligned. The other date/time columns use the same
                ' pattern.
                .AddColumn(SalesOrderLine_RepatList.Fields.RepatSuggestedOwnerEmailSentDateTime, width:=120, caption:="Suggested Owner" & vbNewLine & "Email Sent Date/Time", format:="{0:dd MMM yyyy HH:mm}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight)
                .AddColumn(SalesOrderLine_RepatList.Fields.RepatAllOwnerEmailSentDateTime, width:=120, caption:="Industry List" & vbNewLine & "Email Sent Date/Time", format:="{0:dd MMM yyyy HH:mm}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight)

                .AddColumn(SalesOrderLine_RepatList.Fields.ConsignmentClientName, width:=120, caption:="Consignment" & vbNewLine & "Client")
                ' A masked column with {0:f0} shows the number with no decimal places, centred, so
                ' a stored 1234.0 prints as 1234. The manufacture year column uses the same setup.
                .AddColumn(SalesOrderLine_RepatList.Fields.SalesOrderNo, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, width:=90, caption:="Consignment" & vbNewLine & "Order No", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, format:="{0:f0}")

                .AddColumn(SalesOrderLine_RepatList.Fields.OriginatorClientName, width:=150, caption:="Originator")
                ' Arrival uses the date-only pattern, so any time of day on the delivery date is
                ' dropped from the output.
                .AddColumn(SalesOrderLine_RepatList.Fields.CompositeDeliveryDate, width:=90, caption:="Arrival" & vbNewLine & "Date", format:="{0:dd MMM yyyy}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight)
                .AddColumn(SalesOrderLine_RepatList.Fields.AssetTypeName, width:=90, caption:="Asset Type")
                .AddColumn(SalesOrderLine_RepatList.Fields.AssetModelName, width:=150, caption:="Model")
                .AddColumn(SalesOrderLine_RepatList.Fields.ModelGroupName, width:=160, caption:="Model Group")
                .AddColumn(SalesOrderLine_RepatList.Fields.ManufacturerName, width:=150, caption:="Manufacturer")

                .AddColumn(SalesOrderLine_RepatList.Fields.ModuleSerialNo, width:=100, caption:="Module" & vbNewLine & "Serial No")
                .AddColumn(SalesOrderLine_RepatList.Fields.BadgeClientName, width:=150, caption:="Badge")
                .AddColumn(SalesOrderLine_RepatList.Fields.LabelClientName, width:=150, caption:="Label")
                .AddColumn(SalesOrderLine_RepatList.Fields.ManufacturerSerialNo, width:=100, caption:="Manufacturer" & vbNewLine & "Serial GUID")
                .AddColumn(SalesOrderLine_RepatList.Fields.ManufactureYear, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, width:=90, caption:="Year of" & vbNewLine & "Manufacture", format:="{0:f0}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter)

                .AddColumn(SalesOrderLine_RepatList.Fields.DispatchApprovedDateTime, width:=120, caption:="Dispatch" & vbNewLine & "Approved Date/Time", format:="{0:dd MMM yyyy HH:mm}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight)

                .AddColumn(SalesOrderLine_RepatList.Fields.DestructionApprovedDateTime, width:=120, caption:="Destruction" & vbNewLine & "Approved Date/Time", format:="{0:dd MMM yyyy HH:mm}", alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight)

            End With

            ' The short spacer is placed with the section as it is added to the report, and this
            ' is the only section the report gets.
            _report.AddSection(section, RalnoRo.Reporting.Constants.SpacerType.Short)
        End Sub

    End Class

End Namespace
