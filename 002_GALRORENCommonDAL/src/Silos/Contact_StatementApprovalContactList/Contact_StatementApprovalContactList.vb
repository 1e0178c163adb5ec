Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Contact_StatementApprovalContactList

    ''' <summary>
    ''' Serves cached results of usp_GetContact_StatementApprovalContactList. Nothing is filtered in
    ''' memory, so an entry answers only the exact arguments it was fetched with.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Contact_StatementApprovalContactList"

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

        Public Function [Get](Optional ClientID? As Int32 = Nothing, Optional IsStatementApprovalExceeded As Boolean = False) As CacheItem

            Dim cacheitem As New CacheItem(ClientID, IsStatementApprovalExceeded)
            cacheitem.ProcName = "usp_GetContact_StatementApprovalContactList"
            cacheitem.RootName = "Contact_StatementApprovalContactList"
            cacheitem.RootDisplayName = "Contact_StatementApprovalContactList"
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

                    ' Items are tried latest expiry first. Both branches below require the same
                    ' exact ClientID and IsStatementApprovalExceeded, so truncation does not
                    ' change which item qualifies.
                    If item.IsMaxRows Then

                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            Continue For
                        End If

                        If Not GeneralHelpers.ExactMatch(item.IsStatementApprovalExceeded, IsStatementApprovalExceeded) Then
                            Continue For
                        End If

                        'This cache item includes the maxrows data so no need to requery the DB. The LINQ business code will be applied below.
                        cacheitem = item

                        Exit For

                    End If

                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso item.IsStatementApprovalExceeded = IsStatementApprovalExceeded Then
                        'This cache item does not have maxrows data. Use this data so no need to requery the DB.
                        cacheitem = item
                        Exit For
                    End If

                Next

                'If a data record is not obtained from the cache then retrieve the records from the database
                If cacheitem.MasterData Is Nothing Then

                    'Set the cache record item properties
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' The same key sets the timeout, the cache lifetime and the row cap for this
                    ' list.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_StatementApprovalContactList)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_StatementApprovalContactList)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_StatementApprovalContactList)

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
                        ' Example: MaxRows 500 with 620 rows returned keeps the first 500. If
                        ' MaxRows is 0 and any row comes back, CopyToDataTable throws on the empty
                        ' sequence.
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
                        ' The outer Finally still hides the hourglass on this early return.
                        Return cacheitem
                    End If

                End If

                ' The handler runs on cache hits as well as fresh fetches.
                If cacheitem.IsMaxRows Then
                    'Execute the call back delegate to handle the situation when the cached result is the maximum number of rows
                    APSV.HandleDALIsMaxRows?.Invoke(cacheitem)
                End If

                ' Returns the cached item itself, not a copy, so changes a caller makes to
                ' MasterData show in later cache hits.
                Return cacheitem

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
        Public Property ClientID As Int32?
        Public Property IsStatementApprovalExceeded As Boolean

        ''' <summary>
        ''' Builds its parameters on each read, and the names must match the procedure's parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                   {
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                    ParameterHelper.CreateParameter("IsStatementApprovalExceeded", SqlDbType.Bit, ParameterDirection.Input, IsStatementApprovalExceeded)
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

        Public Sub New(ClientID As Int32?, IsStatementApprovalExceeded As Boolean)
            Me.ClientID = ClientID
            Me.IsStatementApprovalExceeded = IsStatementApprovalExceeded
        End Sub

    End Class
End Namespace
