' Builds a service summary report for one consignment (sales) order, in one or more of four
' variants: disposal, triage for the consignment client, triage for the originator, or
' repatriation. The constructor does all the data loading. It reads the sales order row, the
' config row and the asset count lists the chosen variants need, and throws CacheItemException as
' soon as any load fails. It then derives the title, file name and display flags. GenerateReport
' creates an A4 portrait report and appends sections in a fixed order. Each section helper reads
' fields set by the constructor and writes into the shared _report.
Imports GALROREN.Common.DAL
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.SalesOrder_Summary.Custom
''' <summary>
''' Implements IReport through DocumentFileName and GenerateReport. An instance is fully loaded once
''' construction succeeds, so GenerateReport touches the data layer again only for the missing-asset
''' list. Each list that is loaded only under a report-type flag is also read only under that same
''' flag, so its field stays Nothing for other report types without being dereferenced.
''' </summary>
Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

    ''' <summary>
    ''' Assigned a new report object on each GenerateReport call and then used by every section
    ''' helper. The helpers are private and called only from GenerateReport after this assignment;
    ''' calling one earlier would find Nothing here.
    ''' </summary>
    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

#Region "Variable Declarations / Constants"
    ''' <summary>
    ''' Set in the constructor from the report-type flags. If several flags are true, the last
    ''' matching assignment wins. Used both as the header title and as the tail of DocumentFileName.
    ''' </summary>
    Private ReadOnly _reportTitle As String
    ''' <summary>
    ''' These two colours style the header of both columns in every asset count grid.
    ''' </summary>
    Private ReadOnly _headerBackColor As Color = Color.Silver
    Private ReadOnly _headerFontColor As Color = Color.Black

    ''' <summary>
    ''' Nullable, but the constructor always stores a value taken from a non-nullable parameter. It
    ''' is passed unchanged to every sales-order-scoped data call, including the missing-asset query
    ''' in GenerateReport.
    ''' </summary>
    Private ReadOnly _salesOrderID As Integer?

    ''' <summary>
    ''' These four report-type flags come straight from the constructor. They decide which lists are
    ''' loaded, which title is used and which sections GenerateReport adds.
    ''' </summary>
    Private ReadOnly _isDisposal As Boolean
    Private ReadOnly _isTriageConsignment As Boolean
    Private ReadOnly _isTriageOriginator As Boolean
    ''' <summary>
    ''' Derived, never passed in: true when either triage flag is set. It gates every
    ''' triage-specific load and section.
    ''' </summary>
    Private ReadOnly _isTriageRefurbishment As Boolean
    Private ReadOnly _isRepatriation As Boolean

    ''' <summary>
    ''' These five display flags are read from the single sales order row in the constructor. They
    ''' turn the missing, foreign, non-conforming and processed sections on or off.
    ''' </summary>
    Private ReadOnly _isConsignmentClientInstaller As Boolean
    Private ReadOnly _isNonConforming As Boolean
    Private ReadOnly _hasMissingAsset As Boolean
    Private ReadOnly _hasForeignAsset As Boolean
    Private ReadOnly _hasProcessedAsset As Boolean

    ''' <summary>
    ''' Stays False unless a disposal, triage or repatriation block in the constructor overwrites it
    ''' from the sales order row. When True, each count column header shows that grid's summed total
    ''' instead of no caption.
    ''' </summary>
    Private ReadOnly _isTotalCaptionShowing As Boolean = False

    'Declare common cache items
    Private ReadOnly _salesOrder_ReportCacheItem As CacheItem
    ''' <summary>
    ''' The expected, additional and destruction-approved lists are loaded for every report type.
    ''' The constructor passes the disposal and triage flags through to their data calls.
    ''' </summary>
    Private ReadOnly _salesOrderLine_ExpectedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_AdditionalAssetCacheItem As CacheItem
    ''' <summary>
    ''' Loaded only when _isDisposal is true, and read only inside the disposal branch of the
    ''' received grid.
    ''' </summary>
    Private ReadOnly _salesOrderLine_DispatchApprovedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_DestructionApprovedAssetCacheItem As CacheItem

    ''' <summary>
    ''' These eight triage lists are loaded only when _isTriageRefurbishment is true. Otherwise they
    ''' remain Nothing.
    ''' </summary>
    Private ReadOnly _salesOrderLine_TriageAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_ProcessingCompleteAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_FailedInWarrantyAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_FailedNonWarrantyAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_FailedOutWarrantyAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_FailedUnknownWarrantyAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_DispatchedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_StoredAssetCacheItem As CacheItem

    ''' <summary>
    ''' The received, repatriated and destroyed lists are loaded only when _isRepatriation is true,
    ''' for use by SalesOrderLine_RepatriationGrid.
    ''' </summary>
    Private ReadOnly _salesOrderLine_ReceivedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_RepatriatedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_OwnerForeignAssetSentAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_OwnerForeignAssetElapsedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_UnknownForeignAssetSentAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_UnknownForeignAssetElapsedAssetCacheItem As CacheItem
    Private ReadOnly _salesOrderLine_DestroyedAssetCacheItem As CacheItem
    ''' <summary>
    ''' Must hold exactly one row, which the constructor enforces. The intro and non-conformance
    ''' text helpers read Rows(0) without further checks.
    ''' </summary>
    Private ReadOnly _configCacheItem As CacheItem

#End Region

    ''' <summary>
    ''' Set once in the constructor, as "Consignment Order", the order number and the report title.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' Every load is followed by a Success check that throws CacheItemException. A half-built
    ''' instance is therefore never returned. The optional flags default to False, so a call with
    ''' only salesOrderID selects no report type: no title is assigned and no intro text or
    ''' type-specific grids are produced.
    ''' </summary>
    Public Sub New(salesOrderID As Integer, Optional isDisposal As Boolean = False, Optional isTriageConsignment As Boolean = False, Optional isTriageOriginator As Boolean = False, Optional isRepatriation As Boolean = False)

        ' The Integer argument widens implicitly into the nullable field.
        _salesOrderID = salesOrderID
        'NOTE - flags are passed in to implement or disable specific report sections and text
        _isDisposal = isDisposal
        _isTriageConsignment = isTriageConsignment
        _isTriageOriginator = isTriageOriginator
        _isRepatriation = isRepatriation

        ' For example, isTriageOriginator = True with isTriageConsignment = False still gives True
        ' here. That one value then drives all triage loading and sections.
        _isTriageRefurbishment = (_isTriageConsignment OrElse _isTriageOriginator)

        ' primary sales order data
        _salesOrder_ReportCacheItem = APSV.DataLayer.SalesOrder_Report.Get(_salesOrderID)
        ' A failed load throws immediately. No later list is fetched, and the caller receives no
        ' instance.
        If Not _salesOrder_ReportCacheItem.Success Then Throw New CacheItemException(_salesOrder_ReportCacheItem)
        ' Exactly one row is required. Many later lines read Rows(0) of this data directly, and
        ' the same DataTable becomes the report's base data.
        If Not _salesOrder_ReportCacheItem.IsSingleRow Then Throw New CacheItemException(_salesOrder_ReportCacheItem, True)

        ' sales  order line (asset) counts
        _salesOrderLine_ExpectedAssetCacheItem = APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.Get(_isDisposal, _isTriageRefurbishment, _salesOrderID)
        ' The same Success check follows every load below.
        If Not _salesOrderLine_ExpectedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ExpectedAssetCacheItem)

        _salesOrderLine_AdditionalAssetCacheItem = APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.Get(_isDisposal, _isTriageRefurbishment, _salesOrderID)
        If Not _salesOrderLine_AdditionalAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_AdditionalAssetCacheItem)

        ' Loaded regardless of type because two sections read it: the disposal branch of the
        ' received grid and the triage completed grid.
        _salesOrderLine_DestructionApprovedAssetCacheItem = APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.Get(_isDisposal, _isTriageRefurbishment, _salesOrderID)
        If Not _salesOrderLine_DestructionApprovedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_DestructionApprovedAssetCacheItem)

        ' Disposal-only data. This block runs before the triage and repatriation blocks, so its
        ' total-caption setting is overwritten if either of those flags is also true.
        If _isDisposal Then
            ' Unlike the three lists above, this call takes only the sales order ID.
            _salesOrderLine_DispatchApprovedAssetCacheItem = APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_DispatchApprovedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_DispatchApprovedAssetCacheItem)

            'Add TotalAssetCount column for this section
            _isTotalCaptionShowing = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASMULTIPLEDISPOSALASSETTYPE)
        End If

        ' Triage loads: eight lists used by the received, processed and completed sections.
        If _isTriageRefurbishment Then

            ' Feeds the triage grid inside the received section.
            _salesOrderLine_TriageAssetCacheItem = APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_TriageAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_TriageAssetCacheItem)

            ' This and the four failed-warranty lists feed SalesOrderLine_AssetsProcessedGrid.
            ' That grid is added only when the order also has processed assets.
            _salesOrderLine_ProcessingCompleteAssetCacheItem = APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_ProcessingCompleteAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ProcessingCompleteAssetCacheItem)

            _salesOrderLine_FailedInWarrantyAssetCacheItem = APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_FailedInWarrantyAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_FailedInWarrantyAssetCacheItem)

            _salesOrderLine_FailedNonWarrantyAssetCacheItem = APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_FailedNonWarrantyAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_FailedNonWarrantyAssetCacheItem)

            _salesOrderLine_FailedOutWarrantyAssetCacheItem = APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_FailedOutWarrantyAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_FailedOutWarrantyAssetCacheItem)

            _salesOrderLine_FailedUnknownWarrantyAssetCacheItem = APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_FailedUnknownWarrantyAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_FailedUnknownWarrantyAssetCacheItem)

            ' The dispatched and stored lists, together with the destruction-approved list, feed
            ' SalesOrderLine_AssetsCompletedGrid.
            _salesOrderLine_DispatchedAssetCacheItem = APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_DispatchedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_DispatchedAssetCacheItem)

            _salesOrderLine_StoredAssetCacheItem = APSV.DataLayer.SalesOrderLine_Stored_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_StoredAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_StoredAssetCacheItem)

            'Add TotalAssetCount column for this section
            _isTotalCaptionShowing = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASMULTIPLETRIAGEREFURBISHMENTASSETTYPE)

        End If

        ' Repatriation loads. This is the last block that sets _isTotalCaptionShowing, so its
        ' sales order field takes precedence whenever _isRepatriation is true.
        If _isRepatriation Then

            ' Read only by SalesOrderLine_RepatriationGrid, through its
            ' TOTALREPATRIATIONASSETCOUNT column rather than TOTALASSETCOUNT.
            _salesOrderLine_ReceivedAssetCacheItem = APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_ReceivedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ReceivedAssetCacheItem)

            _salesOrderLine_RepatriatedAssetCacheItem = APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_RepatriatedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_RepatriatedAssetCacheItem)

            _salesOrderLine_DestroyedAssetCacheItem = APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.Get(_salesOrderID)
            If Not _salesOrderLine_DestroyedAssetCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_DestroyedAssetCacheItem)

            'Add TotalAssetCount column for this section
            _isTotalCaptionShowing = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASMULTIPLEREPATRIATIONASSETTYPE)

        End If

        ' Config is loaded for every report type, after all sales-order-scoped lists.
        _configCacheItem = APSV.DataLayer.Config.Get()
        If Not _configCacheItem.Success Then Throw New CacheItemException(_configCacheItem)
        ' The single-row requirement makes the Rows(0) reads in the text helpers valid.
        If Not _configCacheItem.IsSingleRow Then Throw New CacheItemException(_configCacheItem, True)

        ' define some display notes for later
        _isConsignmentClientInstaller = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISCONSIGNMENTCLIENTINSTALLER)
        ' These flags are read after all loads have succeeded, so a failure above never leaves
        ' them partly set.
        _isNonConforming = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISNONCONFORMING)
        _hasMissingAsset = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASMISSINGASSET)
        _hasForeignAsset = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASFOREIGNASSET)
        _hasProcessedAsset = _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.HASPROCESSEDASSET)

        ' The checks run in sequence and each overwrites the previous one. With isDisposal and
        ' isRepatriation both true, the title ends as "Repatriation Service Summary". With both
        ' triage flags true, the originator title wins.
        If _isDisposal Then _reportTitle = "Disposal Service Summary"
        If _isTriageConsignment Then _reportTitle = "Triage Service Summary - Consignment Client"
        If _isTriageOriginator Then _reportTitle = "Triage Service Summary - Originator"
        If _isRepatriation Then _reportTitle = "Repatriation Service Summary"

        ' For example, order number 1234 with isDisposal = True gives "Consignment Order 1234 -
        ' Disposal Service Summary". The number is read as a plain Integer, with no padding.
        DocumentFileName = String.Format("Consignment Order {0} - {1}", _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Integer)(SalesOrder_Report.Fields.SALESORDERNO), _reportTitle)

    End Sub

    ''' <summary>
    ''' Appending order is page order. First come the header and footer, then order details, then
    ''' intro text per flag. Next, the received grids are added unless repatriation, the processed
    ''' grids for triage with processed assets, and the completed grids for triage. After those come
    ''' the repatriation grids, missing assets, a foreign-asset note, and the non-conformance text
    ''' last. The foreign-asset note appears only when foreign assets exist and the client is not a
    ''' consignment client installer. It states SALESORDERLINEFOREIGNASSETCOUNT from the sales order
    ''' row: a count of 3 reads "Note that 3 foreign asset(s) were also received…".
    ''' </summary>
    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

        'Create Report class
        _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _salesOrder_ReportCacheItem.Data)

        ' Header and Footer
        HeaderFooterSection()

        ' Sales Order Details
        SalesOrder_DetailsSection()

        ' ##########################################
        ' Fetch Text for section based on report type

        If _isDisposal Then Config_DisposalSummaryIntroText()
        ' The intro checks are independent Ifs. Two true flags therefore add two intro texts, one
        ' after the other, in the order shown.
        If _isTriageConsignment Then Config_ConsignmentTriageSummaryIntroText()
        If _isTriageOriginator Then Config_OriginatorTriageSummaryIntroText()
        If _isRepatriation Then Config_RepatriationSummaryIntroText()

        ' Assets Received section
        If Not _isRepatriation Then SalesOrderLine_AssetsReceivedGrid()

        ' Assets Processed section
        If _hasProcessedAsset AndAlso _isTriageRefurbishment Then SalesOrderLine_AssetsProcessedGrid()

        ' Assets Completed section
        If _isTriageRefurbishment Then SalesOrderLine_AssetsCompletedGrid()

        ' SalesOrderLine (Asset) - Completed Assets - Repatriation
        If _isRepatriation Then SalesOrderLine_RepatriationGrid()

        ' SalesOrderLine (Asset) - Missing
        If _hasMissingAsset Then SalesOrderLine_MissingGrid()

        ' Foreign (Client-owned Asset Received)
        If _hasForeignAsset AndAlso Not _isConsignmentClientInstaller Then SalesOrder_ForeignAssetSection()

        ' Non-Conforming Asset Report
        If _isNonConforming Then SalesOrder_NonConformingSection()

        ' FINISH!!
        Return _report
    End Function

#Region " Report Sections"
    ''' <summary>
    ''' Create the header and footer sections of the report
    ''' </summary>
    Private Sub HeaderFooterSection()

        ' Add Standard Header 
        _report.AddHeaderSection(CustomCommon.StandardHeader(_reportTitle, Nothing))

        ' ========================================================================================

        ' Add Standard Footer for A4
        _report.AddFooterSection(Common.GenericFooter())

    End Sub

    ''' <summary>
    ''' Create the Sales Order details section of the report
    ''' </summary>
    Private Sub SalesOrder_DetailsSection()

        ' #####################################
        ' DETAILS FOR THIS CONSIGNMENT ORDER

        Dim listSection As New ListSection(_report.PageType, _salesOrder_ReportCacheItem.Data, Nothing, 20, shaded:=False, allowWordWrap:=False, BorderBottomThickness:=8)
        ' One 160-wide column of label and value pairs, all bound to the single sales order row
        ' passed to the list section.
        Dim repColumn As ListSectionColumn = listSection.NewColumn(160)
        ' The date renders as day, abbreviated month and four-digit year, such as 05 Mar 2021
        ' style output.
        repColumn.AddItem("Report Date:", SalesOrder_Report.Fields.REPORTDATE, Nothing, Format:="{0:dd MMM yyyy}")
        repColumn.AddItem("Consignment Client:", SalesOrder_Report.Fields.CONSIGNMENTCLIENTNAME)
        repColumn.AddItem("Originator:", SalesOrder_Report.Fields.ORIGINATORCLIENTNAME)
        ' The "d2" format pads to at least two digits: order 7 shows as "07", while 1234 stays
        ' "1234".
        repColumn.AddItem("Consignment Order No:", SalesOrder_Report.Fields.SALESORDERNO, Nothing, Format:="{0:d2}")
        repColumn.AddItem("Consignment Receipt Date:", SalesOrder_Report.Fields.ACTUALDELIVERYDATETIME, Nothing, Format:="{0:dd MMM yyyy}")
        ' The line spacer separates the details block from the intro text that follows.
        _report.AddSection(listSection, SpacerType.Line)

    End Sub

    ''' <summary>
    ''' Fetch Text for Section in _reportType Report Section -  The Disposal Summary Intro Text
    ''' </summary>
    Private Sub Config_DisposalSummaryIntroText()
        ' Rows(0) is guaranteed by the single-row check in the constructor. The text comes from
        ' config unchanged.
        _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.DISPOSAL_SUMMARYINTROTEXT))
    End Sub

    ''' <summary>
    ''' Fetch Text for Section in _reportType - The Consignment Triage Summary Intro Text
    ''' </summary>
    Private Sub Config_ConsignmentTriageSummaryIntroText()

        ' This is the same pattern with the consignment-client triage text field.
        _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.TRIAGE_CONSIGNMENTCLIENTINTROTEXT))

    End Sub


    ' ##########################################

    ''' <summary>
    ''' Fetch Text for Section in _reportType - The Originator Triage Summary Intro Text
    ''' </summary>
    Private Sub Config_OriginatorTriageSummaryIntroText()

        ' This is the same pattern with the originator triage text field.
        _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.TRIAGE_ORIGINATORCLIENTINTROTEXT))

    End Sub

    ' ##########################################

    ''' <summary>
    ''' Fetch Text for Section in _reportType Report Section -  The Repatriation Summary Intro Text
    ''' </summary>
    Private Sub Config_RepatriationSummaryIntroText()
        ' This is the same pattern with the repatriation text field.
        _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPATRIATION_CONSIGNMENTCLIENTINTROTEXT))
    End Sub

    ' ##########################################

    ''' <summary>
    ''' Create the Assets Received GridSection - Expected Assets / Additional Asset / Destruction Approved / Dispatch Approved
    ''' </summary>
    Private Sub SalesOrderLine_AssetsReceivedGrid()
        ' A lead-in sentence, then a styled heading. Every grid section below opens with this same
        ' two-line pattern.
        _report.AddTextSection("The following assets were received:")
        ' The same positional styling arguments are reused for the processed, completed and
        ' repatriation headings. Change them together to keep the headings consistent.
        _report.AddTextSection("Assets Received", Nothing, AlignmentH.MiddleLeft, AbstractBorderType.HorizontalLines, True, False, Nothing, Color.White, Color.Black, MarginBottom:=1)

        Dim gridSection As GridSection
        ' expected assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_ExpectedAssetCacheItem.Data)

        ' The asset type column carries the section caption as its header and has showTotal
        ' enabled.
        gridSection.AddColumn(SalesOrderLine_ExpectedAsset_ReportList.Fields.ASSETTYPENAME, caption:="Expected Assets Received", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        ' The count column is summed over all rows of this list before the grid is built. The sum
        ' is used only for the header caption.
        Dim totalExpectedAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_ExpectedAssetCacheItem.Data, SalesOrderLine_ExpectedAsset_ReportList.Fields.TOTALASSETCOUNT)
        ' Example: rows of 1200 and 34 give a total of 1234. With _isTotalCaptionShowing the
        ' header reads "1,234"; otherwise no caption is passed. Cell values use "n0", meaning
        ' thousands separators and no decimals.
        gridSection.AddColumn(SalesOrderLine_ExpectedAsset_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", totalExpectedAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        ' Each list becomes its own grid section, stacked under the shared heading.
        _report.AddSection(gridSection)

        ' additional assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_AdditionalAssetCacheItem.Data)
        ' The additional-asset grid follows the same two-column pattern, with its own summed
        ' total.
        Dim totalAdditionalAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_AdditionalAssetCacheItem.Data, SalesOrderLine_AdditionalAsset_ReportList.Fields.TOTALASSETCOUNT)

        gridSection.AddColumn(SalesOrderLine_AdditionalAsset_ReportList.Fields.ASSETTYPENAME, caption:="Additional Assets Received", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        ' The caption and width match the expected-asset grid so the count columns line up.
        gridSection.AddColumn(SalesOrderLine_AdditionalAsset_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", totalAdditionalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' Disposal-only grids. The dispatch-approved list is used only here, and it is loaded only
        ' under this same flag.
        If _isDisposal Then
            ' destruction approved assets
            gridSection = New GridSection(_report.PageType, _salesOrderLine_DestructionApprovedAssetCacheItem.Data)
            ' The disposal received section shows the destruction-approved list captioned "Total
            ' Assets Destroyed". The triage completed grid shows the same data captioned
            ' "Destroyed".
            Dim totalDestructionApprovedAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_DestructionApprovedAssetCacheItem.Data, SalesOrderLine_DestructionApproved_ReportList.Fields.TOTALASSETCOUNT)

            gridSection.AddColumn(SalesOrderLine_DestructionApproved_ReportList.Fields.ASSETTYPENAME, caption:="Total Assets Destroyed", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
            gridSection.AddColumn(SalesOrderLine_DestructionApproved_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", totalDestructionApprovedAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
            _report.AddSection(gridSection)

            ' dispatch approved assets
            gridSection = New GridSection(_report.PageType, _salesOrderLine_DispatchApprovedAssetCacheItem.Data)
            ' Sums the dispatch-approved counts for the optional header caption.
            Dim totalDispatchApprovedAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_DispatchApprovedAssetCacheItem.Data, SalesOrderLine_DispatchApproved_ReportList.Fields.TOTALASSETCOUNT)

            gridSection.AddColumn(SalesOrderLine_DispatchApproved_ReportList.Fields.ASSETTYPENAME, caption:="Total Assets Dispatched", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
            gridSection.AddColumn(SalesOrderLine_DispatchApproved_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", totalDispatchApprovedAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
            _report.AddSection(gridSection)

        End If

        ' For triage, the received section ends with the triage category breakdown. The data is
        ' loaded only when this flag is true.
        If _isTriageRefurbishment Then
            ' triage processing based on individual triage asset categories
            gridSection = New GridSection(_report.PageType, _salesOrderLine_TriageAssetCacheItem.Data)

            ' Summed the same way as the other count columns, for the optional caption.
            Dim TotalAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_TriageAssetCacheItem.Data, SalesOrderLine_TriageAsset_ReportList.Fields.TOTALASSETCOUNT)
            gridSection.AddColumn(SalesOrderLine_TriageAsset_ReportList.Fields.ASSETTYPENAME, caption:="Total Assets Received", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
            gridSection.AddColumn(SalesOrderLine_TriageAsset_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
            _report.AddSection(gridSection)
        End If

        ' The spacer closes the received section before any processed, completed or missing
        ' sections.
        _report.AddVerticalSpacerSection()

    End Sub

    ' ##########################################

    ''' <summary>
    ''' Create the Assets Processed GridSection - Processing Complete / Failed in Warranty / Failed Non-Warranty / Failed Out-Warranty / Failed Unknown Warranty
    ''' </summary>
    Private Sub SalesOrderLine_AssetsProcessedGrid()

        ' Added only when _hasProcessedAsset and triage are both true. The five grids below read
        ' triage-only lists.
        _report.AddTextSection("Assets have been processed as follows:")
        _report.AddTextSection("Assets Processed", Nothing, AlignmentH.MiddleLeft, AbstractBorderType.HorizontalLines, True, False, Nothing, Color.White, Color.Black, MarginBottom:=1)

        Dim gridSection As GridSection
        ' Total Processing complete
        gridSection = New GridSection(_report.PageType, _salesOrderLine_ProcessingCompleteAssetCacheItem.Data)

        ' The local total is reassigned before each grid in this method, so each caption shows its
        ' own grid's sum.
        Dim TotalAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_ProcessingCompleteAssetCacheItem.Data, SalesOrderLine_ProcessingComplete_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_ProcessingComplete_ReportList.Fields.ASSETTYPENAME, caption:="Triage & Refurbishment Completed", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_ProcessingComplete_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)

        _report.AddSection(gridSection)

        ' Failed InWarranty
        gridSection = New GridSection(_report.PageType, _salesOrderLine_FailedInWarrantyAssetCacheItem.Data)

        ' Failed-in-warranty grid; same pattern, with its own data and total.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_FailedInWarrantyAssetCacheItem.Data, SalesOrderLine_FailedInWarranty_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_FailedInWarranty_ReportList.Fields.ASSETTYPENAME, caption:="Failed In Warranty", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_FailedInWarranty_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)

        _report.AddSection(gridSection)

        ' Failed NonWarranty
        gridSection = New GridSection(_report.PageType, _salesOrderLine_FailedNonWarrantyAssetCacheItem.Data)

        ' No-warranty failures.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_FailedNonWarrantyAssetCacheItem.Data, SalesOrderLine_FailedNonWarranty_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_FailedNonWarranty_ReportList.Fields.ASSETTYPENAME, caption:="Failed with No Warranty", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_FailedNonWarranty_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' Failed OutWarranty
        gridSection = New GridSection(_report.PageType, _salesOrderLine_FailedOutWarrantyAssetCacheItem.Data)

        ' Out-of-warranty failures.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_FailedOutWarrantyAssetCacheItem.Data, SalesOrderLine_FailedOutWarranty_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_FailedOutWarranty_ReportList.Fields.ASSETTYPENAME, caption:="Failed Out of Warranty", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_FailedOutWarranty_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' Failed UnknownWarranty
        gridSection = New GridSection(_report.PageType, _salesOrderLine_FailedUnknownWarrantyAssetCacheItem.Data)

        ' Unknown-warranty failures close the processed block.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_FailedUnknownWarrantyAssetCacheItem.Data, SalesOrderLine_FailedUnknownWarranty_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_FailedUnknownWarranty_ReportList.Fields.ASSETTYPENAME, caption:="Failed with Unknown Warranty", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_FailedUnknownWarranty_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' The spacer separates processed grids from the completed section.
        _report.AddVerticalSpacerSection()

    End Sub

    ''' <summary>
    ''' Create the Assets Completed GridSection - Destruction Approved / Dispatched / Stored
    ''' </summary>
    Private Sub SalesOrderLine_AssetsCompletedGrid()

        ' Triage only: destroyed, dispatched and stored grids, in that order.
        _report.AddTextSection("Assets have been completed as follows:")
        _report.AddTextSection("Assets Completed", Nothing, AlignmentH.MiddleLeft, AbstractBorderType.HorizontalLines, True, False, Nothing, Color.White, Color.Black, MarginBottom:=1)

        Dim gridSection As GridSection
        ' destruction approved assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_DestructionApprovedAssetCacheItem.Data)

        ' The destruction-approved list is loaded for every report type, but this method runs only
        ' for triage.
        Dim TotalAssertCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_DestructionApprovedAssetCacheItem.Data, SalesOrderLine_DestructionApproved_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_DestructionApproved_ReportList.Fields.ASSETTYPENAME, caption:="Destroyed", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_DestructionApproved_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)

        _report.AddSection(gridSection)

        ' dispatched assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_DispatchedAssetCacheItem.Data)

        ' Dispatched uses the triage-only list, not the disposal dispatch-approved list.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_DispatchedAssetCacheItem.Data, SalesOrderLine_Dispatched_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_Dispatched_ReportList.Fields.ASSETTYPENAME, caption:="Dispatched", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_Dispatched_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' stored assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_StoredAssetCacheItem.Data)

        ' Stored is the last completed grid and is summed the same way.
        TotalAssertCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_StoredAssetCacheItem.Data, SalesOrderLine_Stored_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_Stored_ReportList.Fields.ASSETTYPENAME, caption:="Stored", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_Stored_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalAssertCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' The spacer ends the completed section.
        _report.AddVerticalSpacerSection()

    End Sub

    ''' <summary>
    ''' Create the Assets Completed GridSection (for Repatriation Summary Report only) - Received / Repatriated / Destroyed
    ''' </summary>
    Private Sub SalesOrderLine_RepatriationGrid()

        ' Repatriation replaces the standard received section with this one, reusing its lead-in
        ' text and heading.
        _report.AddTextSection("The following assets were received:")
        _report.AddTextSection("Assets Received", Nothing, AlignmentH.MiddleLeft, AbstractBorderType.HorizontalLines, True, False, Nothing, Color.White, Color.Black, MarginBottom:=1)

        Dim gridSection As GridSection
        ' received assets
        gridSection = New GridSection(_report.PageType, _salesOrderLine_ReceivedAssetCacheItem.Data)

        ' The received list is summed and displayed from TOTALREPATRIATIONASSETCOUNT. The other
        ' two grids here use TOTALASSETCOUNT.
        Dim TotalRepatriationAssetCount As Integer? = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_ReceivedAssetCacheItem.Data, SalesOrderLine_ReceivedAsset_ReportList.Fields.TOTALREPATRIATIONASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_ReceivedAsset_ReportList.Fields.ASSETTYPENAME, caption:="Assets Received", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_ReceivedAsset_ReportList.Fields.TOTALREPATRIATIONASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalRepatriationAssetCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)

        _report.AddSection(gridSection)

        ' Repatriated Asset
        gridSection = New GridSection(_report.PageType, _salesOrderLine_RepatriatedAssetCacheItem.Data)
        ' The same local is reused for each grid's own total.
        TotalRepatriationAssetCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_RepatriatedAssetCacheItem.Data, SalesOrderLine_Repatriated_ReportList.Fields.TOTALASSETCOUNT)
        gridSection.AddColumn(SalesOrderLine_Repatriated_ReportList.Fields.ASSETTYPENAME, caption:="Assets Repatriated", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_Repatriated_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalRepatriationAssetCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)


        ' Destroyed Asset
        gridSection = New GridSection(_report.PageType, _salesOrderLine_DestroyedAssetCacheItem.Data)

        ' The destroyed grid is the last in the repatriation block.
        TotalRepatriationAssetCount = Helpers.GeneralHelpers.Sum(Of Integer?)(_salesOrderLine_DestroyedAssetCacheItem.Data, SalesOrderLine_Destroyed_ReportList.Fields.TOTALASSETCOUNT)
        ' The caption text covers both destroyed assets and those approved for destruction.
        gridSection.AddColumn(SalesOrderLine_Destroyed_ReportList.Fields.ASSETTYPENAME, caption:="Assets Destroyed (or Approved for Destruction)", headerBackColour:=_headerBackColor, headerFontColour:=_headerFontColor, showTotal:=True)
        gridSection.AddColumn(SalesOrderLine_Destroyed_ReportList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, caption:=If(_isTotalCaptionShowing, String.Format("{0:#,###,###}", TotalRepatriationAssetCount), Nothing), Width:=90, Format:="{0:n0}", headerFontColour:=_headerFontColor, headerBackColour:=_headerBackColor)
        _report.AddSection(gridSection)

        ' The spacer separates repatriation grids from the missing-asset section.
        _report.AddVerticalSpacerSection()

    End Sub

    ''' <summary>
    ''' Create the Assets Missing GridSection
    ''' </summary>
    Private Sub SalesOrderLine_MissingGrid()

        ' message to user
        _report.AddTextSection("Some of the expected assets in the consignment were not received:")

        ' missing assets
        Dim supressTotal As Boolean = False

        ' Starts at the Integer default of 0, and stays 0 if no report-type flag is set.
        Dim internalID As Integer

        '*** ACID 44383 - [DL - UAT][] Update the ‘Conditions’ Criteria when selecting only the missing assets
        If _isDisposal Then internalID = 1
        ' The assignments are sequential, so a later true flag overrides an earlier one. Disposal
        ' with repatriation gives 2, and any triage flag gives 3.
        If _isRepatriation Then internalID = 2
        If _isTriageConsignment OrElse _isTriageOriginator Then internalID = 3

        ' This is the only data fetch made after construction. It runs each time this section is
        ' added, with the literal 5, two Nothing arguments and the value chosen above.
        Dim listcache As CacheItem = APSV.DataLayer.SalesOrderLine_List.Get(_salesOrderID, 5, Nothing, Nothing, internalID)
        ' A failure here throws out of GenerateReport, and sections already added to _report are
        ' not returned.
        If Not listcache.Success Then Throw New CacheItemException(listcache)


        ' Unlike the count grids, this grid is built from many positional constructor arguments.
        ' The local supressTotal (False) is passed alongside the "Total" label.
        Dim gridSection = New GridSection(_report.PageType, listcache.Data, AbstractBorderType.HorizontalLines, False, 8, False, Nothing, False, supressTotal, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        ' Three columns per missing line: original asset type, serial number and match status.
        gridSection.AddColumn(SalesOrderLine_List.Fields.ORIGINALASSETTYPENAME, caption:="Asset Type", Width:=120)
        gridSection.AddColumn(SalesOrderLine_List.Fields.ASSETSERIALNO, caption:="Asset Serial Number")
        gridSection.AddColumn(SalesOrderLine_List.Fields.ASSETMATCHTYPENAME, caption:="Status", Width:=180)
        ' The line spacer follows the missing-asset list before the foreign-asset note.
        _report.AddSection(gridSection, SpacerType.Line)


    End Sub

    ''' <summary>
    ''' Create the SalesOrder (Foreign) Asset Section
    ''' </summary>
    Private Sub SalesOrder_ForeignAssetSection()

        ' message to user
        _report.AddTextSection(String.Format("Note that {0} foreign asset(s) were also received in this consignment. We will contact you separately to request collection.", _salesOrder_ReportCacheItem.Data.Rows(0).Field(Of Integer?)(SalesOrder_Report.Fields.SALESORDERLINEFOREIGNASSETCOUNT)))

    End Sub

    ''' <summary>
    ''' Create the Non-Conforming Asset Report
    ''' </summary>
    Private Sub SalesOrder_NonConformingSection()

        ' The non-conformance text is the last section added. It comes from the single config row
        ' loaded in the constructor.
        _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPORTNONCONFORMANCETEXT))

    End Sub
#End Region

End Class
End Namespace
