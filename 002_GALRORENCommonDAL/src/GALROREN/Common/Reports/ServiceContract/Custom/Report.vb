' Builds a portrait document describing one service contract's service steps. The constructor
' loads the contract, its service items and their failure categories once, and throws a
' CacheItemException as soon as any load fails. GenerateReport then lays out a header and footer,
' a block of contract details, and one grid per service item. Each grid shows only that item's
' failure categories, and its optional columns depend on flags in the item row. The loaded data
' stays in readonly fields, so GenerateReport can be called more than once, and each call builds a
' new report object.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Reports

Namespace Global.GALROREN.Common.Reports.ServiceContract.Custom
    Public Class Report
        Implements Interfaces.IReport

        ''' <summary>
        ''' GenerateReport creates this anew on each call, and the section methods assume it is
        ''' already set, so they should only run from there.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _reportSubTitle As String
        Private ReadOnly _serviceContractID As Integer?
        Private ReadOnly _serviceContractCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _serviceItemCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _serviceItemFailureCategoryCacheItem As DAL.Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName


#Region " Constructor "

        Public Sub New(ByVal ServiceContractID As Integer?)
            _serviceContractID = ServiceContractID

            ' The single-row check must come before the title lines below, because they read
            ' Rows(0) directly; if no contract or several contracts match, the exception is raised
            ' instead.
            _serviceContractCacheItem = Helpers.APSV.DataLayer.ServiceContract.Get(_serviceContractID)
            If Not _serviceContractCacheItem.Success Then Throw New CacheItemException(_serviceContractCacheItem, False, False)
            If Not _serviceContractCacheItem.IsSingleRow Then Throw New CacheItemException(_serviceContractCacheItem, True, False)

            ' There is no row-count check here, so an empty item list is accepted and produces a
            ' report with no step grids.
            _serviceItemCacheItem = Helpers.APSV.DataLayer.ServiceItem_List.Get(_serviceContractID, Nothing, False)
            If Not _serviceItemCacheItem.Success Then Throw New CacheItemException(_serviceItemCacheItem, False, False)

            _serviceItemFailureCategoryCacheItem = Helpers.APSV.DataLayer.ServiceItemFailureCategory_List.Get(_serviceContractID)
            If Not _serviceItemFailureCategoryCacheItem.Success Then Throw New CacheItemException(_serviceItemFailureCategoryCacheItem, False, False)

            _reportTitle = "Service Contract - Service Steps"
            _reportSubTitle = _serviceContractCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ServiceContract.Fields.SERVICECONTRACTFULLNAME)
            ' A contract reference of "SC01" gives "Service Contract SC01 - Service Steps"; a null
            ' reference leaves a double space where the reference would be.
            _DocumentFileName = String.Format("Service Contract {0} - Service Steps", _serviceContractCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ServiceContract.Fields.SERVICECONTRACTREF))
        End Sub

#End Region

#Region " Report Creation "

        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport
            ' The report is bound to the single-row contract table, while each step grid later
            ' supplies its own filtered table.
            _report = New RalnoRoReport(Constants.PageTypes.A4_Portrait, _serviceContractCacheItem.Data)

            HeaderFooterSection()
            ServiceContractSection()
            ' Grids are added in the order of the service item rows returned by the data layer,
            ' and each row's flags decide that grid's optional columns.
            For Each row As DataRow In _serviceItemCacheItem.Data.Rows
                ServiceItemFailureCategoryGrid(row)
            Next

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(CustomCommon.StandardHeader(_reportTitle, _reportSubTitle, False))
            _report.AddFooterSection(Common.GenericFooter(Nothing))
        End Sub

        Private Sub ServiceContractSection()
            ' Lists the contract's descriptive fields in one column, reading from the same
            ' single-row table that supplies the subtitle and file name.
            Dim list = New ListSection(_report.PageType, _serviceContractCacheItem.Data,,20)
            Dim lcol = list.NewColumn(130)
            lcol.AddItem("Client:", DAL.Silos.ServiceContract.Fields.CLIENTNAME)
            lcol.AddItem("Service Type:", DAL.Silos.ServiceContract.Fields.SERVICETYPENAME)
            lcol.AddItem("Asset Type:", DAL.Silos.ServiceContract.Fields.ASSETTYPENAME)
            lcol.AddItem("Service Contract Name:", DAL.Silos.ServiceContract.Fields.SERVICECONTRACTNAME)
            lcol.AddItem("Service Contract Ref:", DAL.Silos.ServiceContract.Fields.SERVICECONTRACTREF)

            _report.AddSection(list, Constants.SpacerType.Full)
        End Sub

        Private Sub ServiceItemFailureCategoryGrid(ByVal row As DataRow)
            ' The grid source is the failure-category table passed through Filter on this item's
            ' SERVICEITEMID, so each grid carries only its own categories. Field(Of Integer)
            ' throws if that ID is DBNull. The title group column places the item's report text
            ' above its rows.
            Dim grid As New GridSection(_report.PageType, Filter(_serviceItemFailureCategoryCacheItem.Data, ServiceItemFailureCategory_List.Fields.SERVICEITEMID, row.Field(Of Integer)(ServiceItem_List.Fields.SERVICEITEMID)), Constants.AbstractBorderType.HorizontalLines, , , , , , , , , , , , , , True)
            grid.AddTitleGroupColumn(ServiceItemFailureCategory_List.Fields.SERVICEITEMREPORTTEXT, RalnoRo.Reporting.Constants.ColumnType.TextColumn)

            ' Both difference bounds depend on the same flag, so the minimum and maximum columns
            ' appear together or not at all. The format shows 1234.5 as "1,234.5" and 0.12345 as
            ' "0.123", and drops trailing zeros, so 2 shows as "2".
            If row.Field(Of Boolean)(ServiceItem_List.Fields.ISTESTRESULTDIFF) Then
                grid.AddGroupColumn(ServiceItemFailureCategory_List.Fields.MINTESTRESULTDIFF, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , "Minimum Difference to Pass", , , , "{0:###,0.###}")
            End If
            If row.Field(Of Boolean)(ServiceItem_List.Fields.ISTESTRESULTDIFF) Then
                grid.AddGroupColumn(ServiceItemFailureCategory_List.Fields.MAXTESTRESULTDIFF, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , "Maximum Difference to Pass", , , , "{0:###,0.###}")
            End If

            ' Each optional group column is added only when its flag is True in the item row;
            ' Field(Of Boolean) throws if a flag is DBNull.
            If row.Field(Of Boolean)(ServiceItem_List.Fields.HASSOFTWARECODE) Then
                grid.AddGroupColumn(ServiceItemFailureCategory_List.Fields.SOFTWARECODEREPORTTEXT, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , "Requires Report Code?")
            End If
            If row.Field(Of Boolean)(ServiceItem_List.Fields.ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL) Then
                grid.AddGroupColumn(ServiceItemFailureCategory_List.Fields.AUTODESTRUCTIONAPPROVEDONCRITICALFAILREPORTTEXT, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , "Approve Destruction on Critical Fail?")
            End If

            ' Shared by every detail column below so that they all render in the same colour.
            Dim DetailColour As Drawing.Color = Drawing.Color.DimGray
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.FAILURECATEGORYNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , "Failure Category",,,,,,,,,,,,, DetailColour)
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.FAILURETYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , "Failure Type",,,120,,,,,,,,,, DetailColour)
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.ISREPAIRABLE, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , "Repairable?",,,75,,,,,,,,,, DetailColour)
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.ISWARRANTY, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , $"Warranty{vbNewLine}Failure?",,,75,,,,,,,,,, DetailColour)
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.WARRANTYYEAR, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , $"Warranty{vbNewLine}Years",,,75,,,,,,,,,, DetailColour)
            grid.AddColumn(ServiceItemFailureCategory_List.Fields.ISACTIVE, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, , "Active?",,,75,,,,,,,,,, DetailColour)
            _report.AddSection(grid, Constants.SpacerType.Full)
        End Sub

#End Region

    End Class
End Namespace
