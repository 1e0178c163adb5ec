' Reads stocktake asset audit rows through the usp_GetStocktakeAssetAudit stored procedure and
' keeps each result table in an in-memory list of cache items, matched on the optional
' StocktakeID. Get first rebuilds that list without expired items, then reuses the matching item
' with the latest expiry. Only when nothing matches does it open a connection, run the procedure
' with parameters built by CacheItem.SQLParameters, cut the table to the configured row cap and
' add the new item to the list. Each call sets APSV.LastActivityDateTime and invokes the hourglass
' and max-rows delegates on APSV when they are set. Fields holds column-name strings for reading
' the returned table.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeAssetAudit
    Public Class API
        ''' <summary>
        ''' Supplied once at construction and used for every connection Get opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by all calls to Get on this instance, which takes items out and adds them back
        ''' while pruning.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StocktakeAssetAudit"

        ''' <summary>
        ''' True only when exactly one cached item carries this id, so both zero matches and
        ''' duplicates give False; ids come from DateTime.Now.Ticks when an item is first filled.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim c = Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()
                Return (c = 1)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' StocktakeID may be Nothing and is both the procedure argument and the cache match key.
        ''' When the database call fails, the unfilled item comes back after Finalise has recorded
        ''' the error.
        ''' </summary>
        Public Function [Get](Optional ByVal StocktakeID As Integer? = Nothing) As CacheItem
            ' Starts as a blank candidate; it is replaced by a cached match below, and MasterData
            ' still being Nothing is what triggers the database call.
            Dim d As New CacheItem(StocktakeID)
            d.ProcName = "usp_GetStocktakeAssetAudit"
            d.RootName = "StocktakeAssetAudit"
            d.RootDisplayName = "StocktakeAssetAudit"

            Dim proc_key As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' Pruning: the loop runs once per item counted at the start, taking one item and
                ' adding it back only if it has not expired. For example, with 3 items of which 1
                ' has expired, three takes and two adds leave 2.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                ' Latest expiry first, so the most recently filled match wins; both branches apply
                ' the same StocktakeID test.
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                            d = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                            d = item
                            Exit For
                        End If
                    End If
                Next

                If d.MasterData Is Nothing Then
                    'Not been run before so run it
                    d.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap are read from per-procedure data-layer
                    ' settings before the query runs.
                    d.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit)
                    d.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit)
                    d.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit)

                    Dim cnn As New Framework.Connection()
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so the copy kept on the item
                    ' and the instances given to the command below are separate objects, since a
                    ' SqlParameter may belong to only one command's collection.
                    d.Parameters = d.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception so that the general catch
                        ' reaches Finalise and the Finally still closes up.
                        If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(cnn.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = cnn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = d.QueryTimeout
                        cmd.CommandText = d.ProcName
                        cmd.Parameters.AddRange(d.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Row cap: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. When MaxRows is Nothing the comparison
                        ' is not True, so nothing is trimmed.
                        If dt.Rows.Count > d.MaxRows Then
                            d.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(d.MaxRows.Value).CopyToDataTable
                        End If

                        d.MasterData = dt
                        ' Only fills that got this far without an exception are cached; a failed
                        ' query leaves the list unchanged.
                        Me.CacheItemList.Add(d)

                        ' proc_key is still Nothing here; SqlException and other exceptions are
                        ' passed to Finalise in different argument positions.
                        d.Finalise(proc_key, startTicks)

                    Catch ex As SqlClient.SqlException
                        d.Finalise(proc_key, startTicks, , , ex)
                    Catch ex As Exception
                        d.Finalise(proc_key, startTicks, , ex)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released either way.
                        If cnn IsNot Nothing Then
                            cnn.CloseConn()
                        End If
                        cnn.Dispose()
                        da.Dispose()
                    End Try

                    ' Failed fills return at once and skip the max-rows handler.
                    If d.Success = False Then
                        Return d
                    End If
                End If

                ' Reused cached items that were trimmed earlier raise the handler again on every
                ' call.
                If d.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(d)
                End If

                Return d
            Finally
                ' Runs on every exit, including the early return and cache hits where no show was
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Procedure argument and the key that API.Get matches cached items on.
        ''' </summary>
        Public Property StocktakeID As Integer?

        ''' <summary>
        ''' Rebuilt from StocktakeID on each read, so each caller gets its own parameter object.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, Me.StocktakeID)}
            End Get
        End Property
        ''' <summary>
        ''' Copies the freshly built SQLParameters into a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim c As New List(Of SqlClient.SqlParameter)
                c.AddRange(Me.SQLParameters)
                Return c
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal StocktakeID As Integer?)
            Me.StocktakeID = StocktakeID
        End Sub
    End Class

    ''' <summary>
    ''' Column-name constants for reading rows of MasterData by name.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME As String = "EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME"
        Public RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME As String = "RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME"
        Public STOCKTAKEASSETAUDITID As String = "STOCKTAKEASSETAUDITID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

        Public HASRESORT As String = "HASRESORT"
        Public FILEREFID As String = "FILEREFID"
        Public HASFILEREFID As String = "HASFILEREFID"
        Public EXPECTEDSTOCKLOCATIONID As String = "EXPECTEDSTOCKLOCATIONID"
        Public RESORTSTOCKLOCATIONID As String = "RESORTSTOCKLOCATIONID"

    End Module
End Namespace
