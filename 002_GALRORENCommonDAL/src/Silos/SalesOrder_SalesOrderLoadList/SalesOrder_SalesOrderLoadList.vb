Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_SalesOrderLoadList

    Public Class API

        ''' <summary>
        ''' Credentials are read only on a cache miss, to open a fresh connection for that one
        ''' query.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' The cache belongs to this API instance. BlockingCollection lets the purge loop in Get
        ''' take items out and put them back while other threads use the same list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_SalesOrderLoadList"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns True only when exactly one cached item has this id, so zero or duplicate matches
        ''' both give False. Ids are Date.Now.Ticks values assigned on a cache miss.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Function [Get](
         Optional ByVal SalesOrderLoadID As Integer? = Nothing
        ) As CacheItem

            ' create a cache item to look for or add...
            Dim cacheResult As New CacheItem(SalesOrderLoadID:=SalesOrderLoadID)
            cacheResult.ProcName = "usp_GetSalesOrder_SalesOrderLoadList"
            cacheResult.RootName = "SalesOrder_SalesOrderLoadList"
            cacheResult.RootDisplayName = "SalesOrder_SalesOrderLoadList"
            Dim errorText As String = Nothing

            ' Activity time is stamped on every call, including cache hits.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' tidy up (remove all expired cache items)
                For i As Integer = 1 To Me.CacheItemList.Count
                    ' The loop runs as many times as the collection held when it started. Each
                    ' pass takes one item and re-adds it only if it has not yet expired, so live
                    ' items rotate and expired ones are dropped. Example: three items with one
                    ' expired gives three takes and two adds. If TryTake fails, AndAlso stops
                    ' before item is touched.
                    Dim item As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
                Next

                ' search for match based on passed params

                For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' Both branches compare only the single id, so a max-rows item is matched
                    ' exactly like any other here. Items are scanned latest-expiring first, so the
                    ' freshest match wins.
                    If item.IsMaxRows Then
                        ' if the item has reached max rows, search only on specific parameters
                        If Not (
                     GeneralHelpers.ExactMatch(item.SalesOrderLoadID, SalesOrderLoadID)
                     ) Then
                            Continue For
                        End If
                        cacheResult = item
                        Exit For

                    Else
                        If GeneralHelpers.ExactMatch(item.SalesOrderLoadID, SalesOrderLoadID) Then
                            cacheResult = item
                            Exit For
                        End If
                    End If
                Next

                ' The candidate has no MasterData exactly when no cached item was found, because
                ' items enter the cache only after MasterData is set.
                If cacheResult.MasterData Is Nothing Then

                    ' The tick-based id is what CacheExists looks up later.
                    cacheResult.CacheItemID = Date.Now.Ticks
                    cacheResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_SalesOrderLoadList)
                    cacheResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_SalesOrderLoadList)
                    cacheResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_SalesOrderLoadList)

                    Dim conn As New Connection
                    Dim sqlComm As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim queryStartTicks As Long = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on each read. The command gets
                    ' its own set because a SqlParameter can belong to only one parameter
                    ' collection.
                    cacheResult.Parameters = cacheResult.SQLParameters
                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by returning False. Turning that into an
                        ' exception sends it through the general Catch, so the item is finalised
                        ' with the connection error.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlComm = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheResult.QueryTimeout,
                            .CommandText = cacheResult.ProcName
                        }
                        sqlComm.Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                        adapter.SelectCommand = sqlComm

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count

                        ' Example: with MaxRows 500, a result of 620 rows sets IsMaxRows and keeps
                        ' the first 500. If MaxRows is 0, Take yields no rows and CopyToDataTable
                        ' throws, which lands in the general Catch.
                        If rowCount > cacheResult.MaxRows Then
                            cacheResult.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable
                        End If

                        cacheResult.MasterData = dt

                        ' The item is cached before Finalise runs. A failure before this point
                        ' leaves nothing cached, so the next call queries again.
                        Me.CacheItemList.Add(cacheResult)

                        ' finalise success
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' finalise SQL exception
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ' finalise general exception
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Cleanup runs whether the query succeeded or failed.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Failed items are returned without the max-rows callback.
                    If Not cacheResult.Success Then
                        Return cacheResult
                    End If

                End If

                ' The callback fires for fresh truncated results and also for cached truncated
                ' hits.
                If cacheResult.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheResult)
                End If

                Return cacheResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Extends the framework cache item with the one filter this procedure takes.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property SalesOrderLoadID As Integer?


        ''' <summary>
        ''' A new list and a new parameter are built on every read, passing the nullable id as an
        ''' Int input.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderLoadID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a copy of the SQL parameters, so callers can add to it without touching the base
        ''' list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim tParms As New List(Of SqlParameter)
                tParms.AddRange(Me.SQLParameters)
                Return tParms
            End Get
        End Property


        Public Sub New()
        End Sub

        Public Sub New(SalesOrderLoadID As Integer?)
            Me.SalesOrderLoadID = SalesOrderLoadID
        End Sub

    End Class

End Namespace
