' Builds an A4 landscape grid report of conveyor asset records, filtered by a date range, a
' conveyor status and search text. The constructor fetches the rows once through
' DataLayer.ConveyorAsset_List.Get and throws a CacheItemException if that fetch reports failure,
' so GenerateReport only ever runs on a successful result. GenerateReport creates a RalnoRoReport
' over the fetched data and then calls ConveyorAsset_ListGrid. That method defines eight columns
' and adds them to the report as its one section. The filter fields are read only in the
' constructor.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ConveyorAsset.Excel


    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it. ConveyorAsset_ListGrid reads its PageType
        ''' and adds a section to it, so that method must only be called after the assignment.
        ''' </summary>
        Dim _report As RalnoRoReport

        'variables
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        ''' <summary>
        ''' Nothing is passed to the data layer unchanged as the status filter.
        ''' </summary>
        Private ReadOnly _filterConveyorStatusID As Integer?
        ''' <summary>
        ''' Search text for the data layer. Note that it goes to Get before the status ID, unlike
        ''' the constructor's parameter order.
        ''' </summary>
        Private ReadOnly _dBSearchText As String

        'cache item (data to be displayed on report)
        Private ReadOnly _conveyorAsset_ListCacheItem As CacheItem

        'setup the document filename
        Public ReadOnly Property DocumentFileName As String = "Re-Sort API Calls Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' All work that can fail happens here rather than in GenerateReport. A failed fetch
        ''' therefore surfaces when the report object is created, not when it is rendered.
        ''' </summary>
        Sub New(DateFrom As Date?, DateTo As Date?, FilterConveyorStatusID As Integer?, DBSearchText As String)
            'sets the parameters
            _dateFrom = DateFrom
            _dateTo = DateTo
            _filterConveyorStatusID = FilterConveyorStatusID
            _dBSearchText = DBSearchText

            ' The arguments are ordered date from, date to, search text, status ID. This differs
            ' from the constructor, so take care to keep them aligned when adding filters.
            _conveyorAsset_ListCacheItem = DataLayer.ConveyorAsset_List.Get(_dateFrom, _dateTo, _dBSearchText, _filterConveyorStatusID)

            'check on cache items
            If _conveyorAsset_ListCacheItem.Success = False Then
                ' Throwing stops construction, so no instance exists that holds a failed cache
                ' item.
                Throw New CacheItemException(_conveyorAsset_ListCacheItem, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Each call builds a new RalnoRoReport and overwrites _report, so repeated calls give
        ''' separate report objects over the same fetched data.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Create Report
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _conveyorAsset_ListCacheItem.Data)

            'call procedures to add sections to the report
            'add grid sections
            ConveyorAsset_ListGrid()

            Return _report
        End Function


        ''' <summary>
        ''' The grid is bound to the same Data object as the report. Each AddColumn passes a field
        ''' from ConveyorAsset_List.Fields, a column type, an alignment, a header and a width.
        ''' vbCrLf in a header splits it over two lines. The first column formats its value with
        ''' "{0:dd MMM yyyy HH:mm}": a two-digit day, the abbreviated month name, a four-digit year
        ''' and 24-hour time.
        ''' </summary>
        Private Sub ConveyorAsset_ListGrid()
            ' Create Section
            Dim _gridConveyorAsset_List As GridSection = New GridSection(_report.PageType, _conveyorAsset_ListCacheItem.Data, 16, False, 8, False, Nothing, False, False, "Total",
                Nothing, Nothing, Nothing, False, Nothing, False, False)

            ' Add Columns

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.ADDEDDATETIME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "API Call" & vbCrLf & "Date/Time", "", Nothing, 140, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}",
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.UNIQUEIDENTIFIER, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Unique" & vbCrLf & "Identifier", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.MODENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Conveyor" & vbCrLf & "Mode", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Serial No", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The error and warning message columns are among the widest at 150, matching the
            ' status column.
            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.SHORTERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Error" & vbCrLf & "Message", "", Nothing, 150, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.SHORTWARNINGMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Warning" & vbCrLf & "Message", "", Nothing, 150, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' This is the only MaskedColumn here. It is right-aligned and uses "{0:f0}" to show
            ' the lane with no decimal places, so a value of 4 renders as "4".
            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.LANENO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight,
                "Conveyor" & vbCrLf & "Lane", "", Nothing, 90, Nothing, Nothing, "{0:f0}",
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridConveyorAsset_List.AddColumn(ConveyorAsset_List.Fields.CONVEYORSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Status", "", Nothing, 150, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' Adding the grid is the last step. Because it is the only section added, it makes up
            ' the whole report body.
            _report.AddSection(_gridConveyorAsset_List, SpacerType.Line)
        End Sub

    End Class

End Namespace
