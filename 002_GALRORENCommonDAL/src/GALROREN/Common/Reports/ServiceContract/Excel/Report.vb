' Produces a landscape listing of the service contracts that match the filters passed to the
' constructor. The constructor stores the filters, fetches the matching list once and throws a
' CacheItemException if the fetch fails. GenerateReport then creates the report over that table
' and adds a single grid with one column per contract field. Because the rows are fetched once and
' kept in a readonly field, each GenerateReport call rebuilds the layout from the same data.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Reports.ServiceContract.Excel
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Assigned in GenerateReport before ServiceContract_ListGrid runs, since that method reads
        ''' its PageType.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _serviceTypeID As Integer?
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _isDefault As Boolean
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _serviceContract_ListCacheItem As DAL.Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#Region " Constructor "

        ''' <summary>
        ''' The nullable IDs are passed on unchanged, including Nothing, while IsDefault and
        ''' IsActive are plain Booleans and always carry True or False.
        ''' </summary>
        Public Sub New(ByVal ClientID As Integer?, ByVal ServiceTypeID As Integer?, ByVal AssetTypeID As Integer?, ByVal IsDefault As Boolean, ByVal IsActive As Boolean)
            ' The file name is fixed and does not reflect the filters applied.
            _DocumentFileName = "Service Contracts Report"

            _clientID = ClientID
            _serviceTypeID = ServiceTypeID
            _assetTypeID = AssetTypeID
            _isDefault = IsDefault
            _isActive = IsActive

            ' The data layer takes the filters in a different order from this constructor (asset
            ' type, client, active, service type, default), so any change here must keep the
            ' positions matched. The last argument is passed as Nothing.
            _serviceContract_ListCacheItem = Helpers.APSV.DataLayer.ServiceContract_List.Get(_assetTypeID, _clientID, _isActive, _serviceTypeID, _isDefault, Nothing)
            If Not _serviceContract_ListCacheItem.Success Then Throw New Structures.CacheItemException(_serviceContract_ListCacheItem, False, False)
        End Sub

#End Region

#Region " Report Creation "

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _serviceContract_ListCacheItem.Data)

            ServiceContract_ListGrid()

            Return _report
        End Function

        Private Sub ServiceContract_ListGrid()
            ' The grid reads the same table the report was created with, one row per contract.
            Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _serviceContract_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.HorizontalLines)

            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.CLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Client", , , 90)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICETYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Service" & vbNewLine & "Type", , , 90)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.ASSETTYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Asset" & vbNewLine & "Type", , , 90)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICECONTRACTREF, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Service Contract" & vbNewLine & "Ref", , , 90)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICECONTRACTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Service Contract" & vbNewLine & "Account", , , 120)
            ' The "{0:n0}" mask shows whole numbers with group separators and no decimals, so 1234
            ' appears as "1,234" under an English culture.
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICEITEMCOUNT, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, "No of" & vbNewLine & "Service Steps", , , 60, , , "{0:n0}")
            ' This is the only column with a Sum summary, so the grid totals this count across all
            ' listed contracts, while the other counts appear per row only.
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICECONTRACTITEMACTIVECOUNT, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, "No of" & vbNewLine & "Quarantine Assets", , , 90, , , "{0:n0}")
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICECONTRACTASSIGNMENTCOUNT, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, "No of" & vbNewLine & "Assignments", , , 90, , , "{0:n0}")
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.STOREAFTERDAYS, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, "Store" & vbNewLine & "After Days", , , 90, , , "{0:n0}")
            ' Checkbox columns render the Boolean flags as ticks rather than text.
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.ISDEFAULT, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Default?", , , 60)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.ISACTIVE, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Active?", , , 60)
            grid.AddColumn(DAL.Silos.ServiceContract_List.Fields.SERVICECONTRACTSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Status", , , 120)
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Full)
        End Sub

#End Region

    End Class
End Namespace
