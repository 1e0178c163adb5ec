Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Contact_SimpleList

    ''' <summary>
    ''' Serves cached results of usp_GetContact_SimpleList keyed by the three filter arguments.
    ''' Broader cached results are narrowed in memory instead of querying again.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Contact_SimpleList"

        ''' <summary>
        ''' Returns False both when no item has the id and when more than one does. Ids come from
        ''' Date.Now.Ticks, so two fetches in the same tick share one.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A False flag means no filter on that column, and True keeps only rows where the column
        ''' is True.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False, Optional IsStatementApprovalRecipient As Boolean = False, Optional ClientID? As Int32 = Nothing) As CacheItem

            ' This item starts with no MasterData and keeps none unless the search below swaps in
            ' a cached item; the database test further down relies on that.
            Dim cacheitem As New CacheItem(IsActive, IsStatementApprovalRecipient, ClientID)
            cacheitem.ProcName = "usp_GetContact_SimpleList"
            cacheitem.RootName = "Contact_SimpleList"
            cacheitem.RootDisplayName = "Contact_SimpleList"
            Dim Context As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            ' The Finally below hides the hourglass on every call, including cache hits where it
            ' was never shown.
            Try

                'Expire items from the cache collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Get the data record from the cache collection
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                    ' Items are tried latest expiry first, so the newest match wins. A truncated
                    ' item must match every argument exactly, because rows past MaxRows are
                    ' missing and filtering it further could omit matching rows.
                    If item.IsMaxRows Then

                        If Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
                            Continue For
                        End If

                        If Not GeneralHelpers.ExactMatch(item.IsStatementApprovalRecipient, IsStatementApprovalRecipient) Then
                            Continue For
                        End If

                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            Continue For
                        End If

                        'This cache item includes the maxrows data so no need to requery the DB. The LINQ business code will be applied below.
                        cacheitem = item

                        Exit For

                    End If

                    ' An item fetched with the flag False holds all rows and can serve either
                    ' value, since ApplyLinq filters afterwards. An item fetched with True serves
                    ' only a True request.
                    If item.IsActive AndAlso item.IsActive <> IsActive Then
                        Continue For
                    End If

                    If item.IsStatementApprovalRecipient AndAlso item.IsStatementApprovalRecipient <> IsStatementApprovalRecipient Then
                        Continue For
                    End If

                    ' ClientID is applied by the procedure, not by ApplyLinq, so it must always
                    ' match exactly.
                    If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If

                    'This cache item does not have maxrows data. Use this data so no need to requery the DB. The LINQ business code will be applied below.
                    cacheitem = item

                    Exit For

                Next

                'If a data record is not obtained from the cache then retrieve the records from the database
                If cacheitem.MasterData Is Nothing Then

                    'Set the cache record item properties
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' The same key sets the timeout, the cache lifetime and the row cap for this
                    ' list.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_SimpleList)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_SimpleList)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_SimpleList)

                    'Initalise a new database connection
                    Dim dbConnection As New Framework.Connection

                    'Initalise the ADO Command and DataAdapter
                    Dim sqlCmd As SqlCommand
                    ' Created before the Try so the Finally can dispose it whatever fails.
                    Dim sqlDa As SqlDataAdapter
                    sqlDa = New SqlDataAdapter

                    'Initalise the select DataTable
                    Dim dt As New DataTable

                    'Record the start ticks
                    Dim startTicks As Long = Date.Now.Ticks

                    'Clone the SQL parameters into the parameters property of the cache record item so that it is properly populated for logging purposes
                    cacheitem.Parameters = cacheitem.SQLParameters

                    'Run the data retrieval process wrapped in a Try Catch so that we can handle
                    Try

                        'Execute the call back delegate to make concurrent requests show the hourglass
                        APSV.ShowDALHourGlass?.Invoke()

                        'Open the database connection
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Raised as a plain Exception, so it reaches the general catch below,
                            ' not the SqlException one.
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        'Initalise the sql command and add the stored procedure parameters
                        sqlCmd = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheitem.QueryTimeout,
                        .CommandText = cacheitem.ProcName
                        }
                        ' SQLParameters calls CreateParameter again on each read, so this list is
                        ' separate from the one stored in Parameters above.
                        sqlCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)

                        'Add the sql command to the DataAdapter
                        sqlDa.SelectCommand = sqlCmd

                        'Load and fill the DataTable using a the LoadData and EndLoaddata within the BeginLoaddata and EndLoaddata methods. To support typed datasets.
                        dt.BeginLoadData()
                        sqlDa.Fill(dt)
                        dt.EndLoadData()

                        'Get the number of rows actually retrieved from the database. If it exceeds the MaxRows then set the MaxRows flag and trim the data table back so that it doesn't exceed the maximum
                        Dim RowCount As Integer = dt.Rows.Count

                        ' A count equal to MaxRows is kept whole and does not set the flag.
                        ' Example: MaxRows 500 with 620 rows returned keeps the first 500 in the
                        ' order the procedure sent them. If MaxRows is 0 and any row comes back,
                        ' CopyToDataTable gets an empty sequence and throws, ending in the general
                        ' catch.
                        If RowCount > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheitem.MaxRows).CopyToDataTable
                        End If

                        'Store the select datatable set in the cache record item
                        cacheitem.MasterData = dt

                        'Add the cache record to the CacheItemList
                        Me.CacheItemList.Add(cacheitem)

                        'Set the success property of the finalisation process
                        cacheitem.Finalise(Context, startTicks)

                        'Catch the SQL exceptions and finalise the cache record item
                    Catch ex1 As SqlException
                        ' SqlException goes in the fifth argument and other exceptions in the
                        ' fourth. A failed connection or fill skips the Add above, so nothing is
                        ' cached.
                        cacheitem.Finalise(Context, startTicks, , , ex1)

                        'Catch all exceptions and finalise the cache record item
                    Catch ex2 As Exception
                        cacheitem.Finalise(Context, startTicks, , ex2)

                        'Tidy up
                    Finally
                        If dbConnection IsNot Nothing Then
                            dbConnection.CloseConn()
                        End If
                        dbConnection.Dispose()
                        sqlDa.Dispose()
                    End Try

                    'If cache record retrieval is not successful then return the cache record item to the calling function
                    If Not cacheitem.Success Then
                        ' The failed item is returned before ApplyLinq runs, and the outer Finally
                        ' still hides the hourglass.
                        Return cacheitem
                    End If

                End If

                ' The handler receives the cached item itself, not the filtered copy returned
                ' below, and runs on cache hits as well as fresh fetches.
                If cacheitem.IsMaxRows Then
                    'Execute the call back delegate to handle the situation when the cached result is the maximum number of rows
                    APSV.HandleDALIsMaxRows?.Invoke(cacheitem)
                End If

                'Execute LINQ business code on the MasterData, if any, and dereference the result
                Return cacheitem.ApplyLinq(IsActive, IsStatementApprovalRecipient)

            Finally

                'Execute the call back delegate to make concurrent requests hide the hourglass
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function
    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' One cache entry holding the arguments it was fetched with and the result in MasterData.
    ''' </summary>
    Public Class CacheItem : Inherits DAL.Framework.CacheItem
        Public Property IsActive As Boolean
        Public Property IsStatementApprovalRecipient As Boolean
        Public Property ClientID As Int32?

        ''' <summary>
        ''' Builds its parameters on each read, and the names must match the procedure's parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                   {
                    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                    ParameterHelper.CreateParameter("IsStatementApprovalRecipient", SqlDbType.Bit, ParameterDirection.Input, IsStatementApprovalRecipient),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                    }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlParameter)
                _LinqParameters.AddRange(SQLParameters)

                Return _LinqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(IsActive As Boolean, IsStatementApprovalRecipient As Boolean, ClientID As Int32?)
            Me.IsActive = IsActive
            Me.IsStatementApprovalRecipient = IsStatementApprovalRecipient
            Me.ClientID = ClientID
        End Sub

        ''' <summary>
        ''' Returns a new item carrying the requested flags and a new DataTable, so callers never
        ''' hold the cached table and the cached item is left unchanged.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean, IsStatementApprovalRecipient As Boolean) As CacheItem

            ' ClientID comes from the cached item, which the lookup reuses only on an exact
            ' ClientID match.
            Dim cacheitem As New CacheItem(Me.IsActive, Me.IsStatementApprovalRecipient, ClientID)
            cacheitem.IsActive = IsActive
            cacheitem.IsStatementApprovalRecipient = IsStatementApprovalRecipient
            cacheitem.CacheItemID = Me.CacheItemID
            cacheitem.CacheExpiryMins = Me.CacheExpiryMins
            cacheitem.ExpiryDateTime = Me.ExpiryDateTime
            cacheitem.ProcName = Me.ProcName
            cacheitem.RootName = Me.RootName
            cacheitem.RootDisplayName = Me.RootDisplayName
            cacheitem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim dr As IEnumerable(Of DataRow)
                'Apply the business logic to the cache item
                Try
                    ' Example: a cached unfiltered table of 10 rows, 6 with ISACTIVE True, gives 6
                    ' rows for IsActive True and all 10 for IsActive False.
                    dr = (From row In Me.MasterData
                         Where
                    (Not cacheitem.IsActive OrElse cacheitem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)) AndAlso
                    (Not cacheitem.IsStatementApprovalRecipient OrElse cacheitem.IsStatementApprovalRecipient AndAlso row.Field(Of Boolean)(Fields.ISSTATEMENTAPPROVALRECIPIENT))
                         Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Contact_SimpleList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives
                ' an empty table with the same columns.
                If dr IsNot Nothing AndAlso dr.Count > 0 Then
                    cacheitem.MasterData = dr.CopyToDataTable
                Else
                    cacheitem.MasterData = Me.MasterData.Clone
                End If
            Else
                cacheitem.MasterData = Me.MasterData.Copy
            End If

            Return cacheitem
        End Function
    End Class
End Namespace
