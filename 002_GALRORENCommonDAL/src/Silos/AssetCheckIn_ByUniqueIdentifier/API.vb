Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckIn_ByUniqueIdentifier
    ''' <summary>
    ''' Fetches check-in rows for one unique identifier through a stored procedure. Each instance
    ''' keeps its own in-memory list of cached results.
    ''' </summary>
    Public Class API

        ' Properties
#Region "Properties"
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetCheckIn_ByUniqueIdentifier"
#End Region

        ' Indexers
#Region "Indexers"
        ''' <summary>
        ''' Returns True only when exactly one cached item has this ID. No match or a duplicate ID
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        ' Constructors
#Region "Constructors"
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ' Public Methods
#Region "Public Methods"
        ''' <summary>
        ''' Reuses a matching cached item, or else calls the stored procedure, caps the rows at
        ''' MaxRows and caches the result. A failed call is returned but not cached.
        ''' </summary>
        Public Function [Get](Optional UniqueIdentifier As String = Nothing) As CacheItem

            ' Create Empty Instance
            Dim returnCacheItem As New CacheItem(UniqueIdentifier)

            ' Set RHS Stuff
            returnCacheItem.ProcName = "usp_GetAssetCheckIn_ByUniqueIdentifier"
            returnCacheItem.RootName = "AssetCheckIn_ByUniqueIdentifier"
            returnCacheItem.RootDisplayName = "AssetCheckIn_ByUniqueIdentifier"

            ' Init These
            Dim ErrorMessage As String = Nothing

            ' Say that it's active
            APSV.LastActivityDateTime = Date.Now

            ' The outer Finally hides the hourglass on every exit, including the early return of a
            ' failed result.
            Try

                ' Remove all caches that have expired;
                For i As Integer = 1 To CacheItemList.Count
                    ' Expired items are removed before the search below, so it never returns data
                    ' past its expiry.
                    Dim c As CacheItem = Nothing
                    If CacheItemList.TryTake(c) AndAlso c.ExpiryDateTime > Date.Now Then CacheItemList.Add(c)
                Next

                ' See if we currently have a matching cache item to reuse,
                ' latest expiry first
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' An item cut at MaxRows is reused only when ExactMatch confirms the
                    ' identifier. Other items are compared with the = operator.
                    If item.IsMaxRows Then

                        ' This item has more rows than possible
                        If GeneralHelpers.ExactMatch(item.UniqueIdentifier, UniqueIdentifier) = False Then
                            Continue For
                        Else
                            returnCacheItem = item
                            Exit For
                        End If

                    ElseIf item.UniqueIdentifier = UniqueIdentifier Then
                        returnCacheItem = item
                        Exit For
                    End If
                Next

                ' Perform the DB Call if we need to
                If returnCacheItem.MasterData Is Nothing Then

                    ' Get a Cache Item ID which is created before the StoredProc call that is nigh on unique
                    returnCacheItem.CacheItemID = Date.Now.Ticks

                    ' Load meta data for searches
                    returnCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetCheckIn_ByUniqueIdentifier)
                    returnCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetCheckIn_ByUniqueIdentifier)
                    returnCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetCheckIn_ByUniqueIdentifier)

                    ' Create a new connection and dataadapter
                    Dim conn As New Framework.Connection

                    ' set obj and information for SQL
                    Dim cmd As SqlClient.SqlCommand
                    Dim myData As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Load output parameter data for sorting purposes into linq paramaters
                    returnCacheItem.Parameters = returnCacheItem.SQLParameters

                    ' The hourglass is shown only when the database is called. The outer Finally
                    ' still hides it on every call.
                    Try

                        ' Let the users know that something is happening
                        APSV.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not conn.OpenConn(
                    _appDbCredentials.Server,
                    _appDbCredentials.Database,
                    _appDbCredentials.UserName,
                    _appDbCredentials.Password) Then

                            ' Handle Connection Errors
                            Throw New Exception(conn.ConnectionError)

                        Else

                            ' assign command to connection
                            cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = returnCacheItem.QueryTimeout,
                        .CommandText = returnCacheItem.ProcName}

                            ' Add Parameters
                            cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

                            ' assign command to dataadapter
                            myData.SelectCommand = cmd

                            ' Turn off notifications
                            dt.BeginLoadData()

                            ' Fill the dataset
                            myData.Fill(dt)

                            ' Turn on notifications
                            dt.EndLoadData()

                            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set
                            ' and only the first 500 rows are kept.
                            If dt.Rows.Count > returnCacheItem.MaxRows = True Then
                                returnCacheItem.IsMaxRows = True
                                ' If MaxRows is 0, Take yields no rows and CopyToDataTable throws.
                                ' The general Catch then records the call as failed.
                                dt = dt.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable
                            End If

                            ' Assign the data to the CacheItem
                            returnCacheItem.MasterData = dt

                            ' The Define this item in the Cache collection
                            CacheItemList.Add(returnCacheItem)

                            ' Mark as complete
                            returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
                        End If
                        ' Leaving through Exit Try still runs the Finally, which closes and
                        ' disposes the connection and adapter.
                        Exit Try

                    Catch sqlEx As SqlClient.SqlException

                        ' Mark as complete
                        returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, Nothing, sqlEx, False)
                        Exit Try

                    Catch ex As Exception

                        ' Mark as complete
                        returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, ex, Nothing, False)
                        Exit Try

                    Finally

                        ' Close the connection
                        If conn IsNot Nothing Then conn.CloseConn()

                        ' Clean Up
                        conn.Dispose()
                        myData.Dispose()

                    End Try

                    ' A failure before CacheItemList.Add leaves nothing cached, so a retry goes to
                    ' the database again.
                    If returnCacheItem.Success = False Then

                        ' Return failed result set cacheItem
                        Return returnCacheItem

                    End If
                End If

                ' Check if we have more than max_rows rows of data
                If returnCacheItem.IsMaxRows = True Then
                    ' This is raised for reused items as well as fresh loads, because IsMaxRows
                    ' stays set on the cached item.
                    APSV.HandleDALIsMaxRows?.Invoke(returnCacheItem)
                End If

                ' Return seccessful results
                Return returnCacheItem

            Finally

                ' Let the users know that something is finished
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

    End Class
End Namespace
