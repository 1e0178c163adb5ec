' Builds an A4 landscape grid report listing database users, filtered by user role, search text
' and three Boolean flags. The constructor fetches the rows once through DataLayer.DBUser_List.Get
' and throws a CacheItemException if that fetch reports failure. This means GenerateReport only
' ever works on a successful result. GenerateReport creates a RalnoRoReport over the fetched data
' and calls DBUser_ListGrid. That method adds seventeen columns, mixing text, checkbox and
' formatted date columns, and appends them as a single grid section. The filter fields are read
' only in the constructor.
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


Namespace Global.GALROREN.Common.Reports.DBUser.Excel
    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it. DBUser_ListGrid reads its PageType and
        ''' adds to it, so it must run after that assignment.
        ''' </summary>
        Dim _report As RalnoRoReport

        'variables
        Private ReadOnly _userRoleID As Integer?
        ''' <summary>
        ''' Nothing is forwarded unchanged to the data layer as the role filter.
        ''' </summary>
        Private ReadOnly _isCompositeActive As Boolean
        Private ReadOnly _isUseCase4Authorised As Boolean
        Private ReadOnly _dBSearchText As String
        ''' <summary>
        ''' Last among the constructor parameters, but passed to the data layer second, straight
        ''' after the search text.
        ''' </summary>
        Private ReadOnly _isNotSystem As Boolean

        'cache item (data to be displayed on report)
        Private ReadOnly _dBUser_ListCacheItem As CacheItem

        'setup the document filename
        Public ReadOnly Property DocumentFileName As String = "Users Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' Every filter value is consumed by the single data-layer call below. Changing a field
        ''' afterwards would have no effect on the report.
        ''' </summary>
        Sub New(UserRoleID As Integer?, IsCompositeActive As Boolean, IsUseCase4Authorised As Boolean, DBSearchText As String, IsNotSystem As Boolean)
            'sets the parameters
            _userRoleID = UserRoleID
            _isCompositeActive = IsCompositeActive
            _isUseCase4Authorised = IsUseCase4Authorised
            _dBSearchText = DBSearchText
            _isNotSystem = IsNotSystem

            ' The data layer's order is search text, IsNotSystem, UserRoleID, IsCompositeActive,
            ' IsUseCase4Authorised, which is unlike the constructor's. Swapping IsCompositeActive
            ' and IsUseCase4Authorised would still compile, because both are Boolean, but it would
            ' silently change which users are listed.
            _dBUser_ListCacheItem = DataLayer.DBUser_List.Get(_dBSearchText, _isNotSystem, _userRoleID, _isCompositeActive, _isUseCase4Authorised)


            'check on cache items
            If _dBUser_ListCacheItem.Success = False Then
                ' A failed fetch aborts construction here, so callers see the exception before any
                ' report is built.
                Throw New CacheItemException(_dBUser_ListCacheItem, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Each call creates a new RalnoRoReport and replaces _report, so calling this twice yields
        ''' two independent reports over the same fetched data.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Create Report
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dBUser_ListCacheItem.Data)

            'call procedures to add sections to the report
            'add grid sections
            DBUser_ListGrid()

            Return _report
        End Function

        ''' <summary>
        ''' The grid is bound to the same Data object as the report. Columns are added in the
        ''' sequence below. Each one gets a field from DBUser_List.Fields, a column type, an
        ''' alignment, a header and a width. vbCrLf in a header splits it over two lines.
        ''' </summary>
        Private Sub DBUser_ListGrid()
            ' Create Section
            Dim _gridDBUser_List As GridSection = New GridSection(_report.PageType, _dBUser_ListCacheItem.Data, 16, False, 8, False, Nothing, False, False, "Total",
                Nothing, Nothing, Nothing, False, Nothing, False, False)

            ' Add Columns

            _gridDBUser_List.AddColumn(DBUser_List.Fields.USERNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Username", "", Nothing, 120, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.DISPLAYNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Display Name", "", Nothing, 130, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.USERINITIALS, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Initials", "", Nothing, 60, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.USERROLENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "User Role", "", Nothing, 100, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.CLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Client", "", Nothing, 200, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' At 250, the email column is the widest in this grid, followed by the client column
            ' at 200.
            _gridDBUser_List.AddColumn(DBUser_List.Fields.EMAILADDRESS, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Email Address", "", Nothing, 250, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.OFFICEPHONE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Office Phone", "", Nothing, 100, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.DEFAULTLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Default" & vbCrLf & "Location", "", Nothing, 120, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' Flag fields use CheckboxColumn with centred alignment. This holds for every Is...
            ' field from here through ISTESTSYSTEMUSER.
            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISUSECASE4AUTHORISED, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Use Case 4" & vbCrLf & "Authorised?", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISAUTOCOLLAPSEFILTERPANEL, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Auto-Collapse" & vbCrLf & "Filter Panel?", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)


            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISAUTOCOLLAPSELEFTMENU, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Auto-Collapse" & vbCrLf & "Menu?", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISWEBUSER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Web" & vbCrLf & "User?", "", Nothing, 60, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' ADDEDTEXT sits among the flag columns but stays a left-aligned text column.
            _gridDBUser_List.AddColumn(DBUser_List.Fields.ADDEDTEXT, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Added By", "", Nothing, 90, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISALLLOCKED, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Locked?", "", Nothing, 60, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.ISTESTSYSTEMUSER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Test System User?", "", Nothing, 60, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The "{0:dd MMM yyyy HH:mm}" format gives a two-digit day, the abbreviated month
            ' name, a four-digit year and 24-hour time, centred in a 140-wide column.
            _gridDBUser_List.AddColumn(DBUser_List.Fields.LASTLOGINDATETIME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter,
                "Last Login" & vbCrLf & "Date/Time", "", Nothing, 140, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}",
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            _gridDBUser_List.AddColumn(DBUser_List.Fields.USERSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft,
                "Status", "", Nothing, 150, Nothing, Nothing, Nothing,
                False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' Adding the grid is the last step, and as the only section it forms the whole report
            ' body.
            _report.AddSection(_gridDBUser_List, SpacerType.Line)
        End Sub

    End Class
End Namespace
