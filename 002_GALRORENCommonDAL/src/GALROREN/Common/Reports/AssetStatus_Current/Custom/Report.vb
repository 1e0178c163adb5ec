' Builds a report of current asset status counts, laid out on A4 portrait pages. The constructor
' stores the optional asset type, consignment client, owner client and service type filters plus
' the on-site flag. It resolves display names for the filters that are set, throwing
' CacheItemException when a lookup fails. GenerateReport then adds a shared header and footer. For
' every asset type row cached by the constructor, it adds a details block showing the active
' filters, followed by a grid of status counts fetched with those same filters.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.AssetStatus_Current.Custom
Public Class Report
    Implements IReport

    Private _report As Rendering.RalnoRoReport
    Private ReadOnly _reportTitle As String

    Private ReadOnly _assetTypeID_AssetTypeName As String
    Private ReadOnly _assetTypeID As Integer?
    Private ReadOnly _consignmentClientID_ClientName As String
    Private ReadOnly _consignmentClientID As Integer?
    Private ReadOnly _ownerClientID_ClientName As String
    Private ReadOnly _ownerClientID As Integer?
    Private ReadOnly _serviceTypeID As Integer?
    Private ReadOnly _serviceTypeID_ServiceTypeName As String
    Private ReadOnly _isNotPendingDelivery As Boolean
    Private ReadOnly _assetTypeCacheItem As DAL.Framework.CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Sub New(AssetTypeID As Integer?,
            ConsignmentClientID As Integer?,
            OwnerClientID As Integer?,
            ServiceTypeID As Integer?,
            IsNotPendingDelivery As Boolean)

        _assetTypeID = AssetTypeID
        _consignmentClientID = ConsignmentClientID
        _ownerClientID = OwnerClientID
        _serviceTypeID = ServiceTypeID
        _isNotPendingDelivery = IsNotPendingDelivery

        ' This lookup runs even when no asset type ID is given, and whatever rows it returns are
        ' kept and later drive one details block and one grid per row in GenerateReport.
        _assetTypeCacheItem = APSV.DataLayer.AssetType.Get(_assetTypeID)
        If Not _assetTypeCacheItem.Success Then Throw New CacheItemException(_assetTypeCacheItem)

        ' Only the first row is read here, so this name reflects a single asset type only when an
        ' ID was supplied.
        If _assetTypeID.HasValue Then _assetTypeID_AssetTypeName = _assetTypeCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.AssetType.Fields.ASSETTYPENAME)

        If _consignmentClientID.HasValue Then
            Dim clientCI = APSV.DataLayer.Client.Get(_consignmentClientID)
            If Not clientCI.Success Then Throw New CacheItemException(clientCI)
            ' Requiring exactly one row makes Rows(0) below the one matching client rather than an
            ' arbitrary match.
            If Not clientCI.IsSingleRow Then Throw New CacheItemException(clientCI, True)
            _consignmentClientID_ClientName = clientCI.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
        End If

        If _ownerClientID.HasValue Then
            Dim clientCI = APSV.DataLayer.Client.Get(_ownerClientID)
            If Not clientCI.Success Then Throw New CacheItemException(clientCI)
            If Not clientCI.IsSingleRow Then Throw New CacheItemException(clientCI, True)
            _ownerClientID_ClientName = clientCI.Data.Rows(0).Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
        End If

        If _serviceTypeID.HasValue Then
            Dim serviceCI = APSV.DataLayer.ServiceType.Get(_serviceTypeID)
            If Not serviceCI.Success Then Throw New CacheItemException(serviceCI)
            If Not serviceCI.IsSingleRow Then Throw New CacheItemException(serviceCI, True)
            _serviceTypeID_ServiceTypeName = serviceCI.Data.Rows(0).Field(Of String)(DAL.Silos.ServiceType.Fields.SERVICETYPENAME)
        End If

        _reportTitle = "Work In Progress Report"
        ' The date uses day-month-year order with two-digit day and month, taken from the system
        ' date rather than the machine clock.
        _DocumentFileName = String.Format("WIP {0:dd-MM-yyyy}", APSV.SysDate)
    End Sub

    Public Function GenerateReport() As Rendering.RalnoRoReport Implements IReport.GenerateReport
        ' A fresh report is created on every call, and the section helpers below all write to this
        ' field, so it must be set before they run.
        _report = New Rendering.RalnoRoReport(PageTypes.A4_Portrait, Nothing)

        HeaderFooterSection()

        ' Each asset type row contributes its own details block immediately followed by its own
        ' grid, keeping the pairs together in order.
        For Each assetTypeRow As DataRow In _assetTypeCacheItem.Data.Rows
            DetailsSection(assetTypeRow)

            AssetStatus_CurrentListGrid(assetTypeRow)
        Next

        Return _report
    End Function

    Private Sub HeaderFooterSection()
        _report.AddHeaderSection(Common.GenericHeader(_reportTitle))
        _report.AddFooterSection(Common.GenericFooter)
    End Sub

    Private Sub DetailsSection(row As DataRow)
        Dim ls As New Sections.ListSection(_report.PageType, Nothing, Nothing, 20)

        Dim column As Sections.ListSectionColumn = ls.NewColumn(100, , 0, 30)
        column.AddItem("Asset Type:", Nothing, row.Field(Of String)(DAL.Silos.AssetType.Fields.ASSETTYPENAME))
        ' Filter lines appear only for filters that were supplied, using the names resolved in the
        ' constructor.
        If _consignmentClientID.HasValue Then column.AddItem("Consignment Client:", Nothing, _consignmentClientID_ClientName)
        If _ownerClientID.HasValue Then column.AddItem("Asset Owner:", Nothing, _ownerClientID_ClientName)
        If _serviceTypeID.HasValue Then column.AddItem("Service Type", Nothing, _serviceTypeID_ServiceTypeName)
        If _isNotPendingDelivery Then column.AddItem("On Site Only?:", Nothing, "Yes")

        _report.AddSection(ls, SpacerType.Line)
    End Sub

    Private Sub AssetStatus_CurrentListGrid(row As DataRow)

        ' The asset type ID comes from the current row rather than the constructor argument, so
        ' each grid is limited to its own asset type, while the other filters are shared by every
        ' grid.
        Dim dataCI = APSV.DataLayer.AssetStatus_CurrentList.Get(, row.Field(Of Integer?)(DAL.Silos.AssetType.Fields.ASSETTYPEID), _consignmentClientID, _ownerClientID, _isNotPendingDelivery, _serviceTypeID)
        If Not dataCI.Success Then Throw New CacheItemException(dataCI)

        Dim gs As New Sections.GridSection(_report.PageType, dataCI.Data, AbstractBorderType.HorizontalLines, False)
        gs.AddColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Asset Status")
        ' The Sum summary totals the counts under the column, vbNewLine splits the heading over
        ' two lines, and "{0:n0}" shows whole numbers with group separators, such as 1234 as
        ' "1,234" in English cultures.
        gs.AddColumn(DAL.Silos.AssetStatus_CurrentList.Fields.TOTALCOUNT, ColumnType.TextColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, String.Format("No of{0}Assets", vbNewLine), , , 90, , , "{0:n0}")
        _report.AddSection(gs, SpacerType.Line)
    End Sub
End Class
End Namespace
