' Serves SalesOrderLine_ValidImport rows for an optional SalesOrderID through an in-memory cache
' held by each API instance. Get first drops expired entries, then reuses the entry with the
' latest expiry whose SalesOrderID matches. Only on a miss does it run
' usp_GetSalesOrderLine_ValidImport, using timeout, expiry and row cap from APSV.DataLayer, trim
' the rows to MaxRows and store the result. CacheItem holds the request value and builds the
' SqlParameter list from it, so one object serves as both cache key and query description.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports System.ComponentModel

Namespace Silos.SalesOrderLine_ValidImport

    Public Class API

        ' =====================================================================
        ' Master database accessor for SalesOrderLine_ValidImport data
        ' =====================================================================

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance; expired items are removed at the start of the
        ''' next Get.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_ValidImport"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so none or a duplicate both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Return count of Cache Items where cache item id matches passed id
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](Optional SalesOrderID? As Integer = Nothing) As CacheItem
            ' ----------------------------------------------
            ' Called by each view, returns a CacheItem for
            ' a SalesOrderLine_ValidImport
            ' ----------------------------------------------

            ' Look in cache for CacheItem which matches parameters and hasn't expired
            Dim CacheItem As New CacheItem(SalesOrderID)
            CacheItem.ProcName = "usp_GetSalesOrderLine_ValidImport"
            CacheItem.RootName = "SalesOrderLine_ValidImport"
            CacheItem.RootDisplayName = "SalesOrderLine_ValidImport"

            Dim UserError As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Remove aged out items from Cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim outItem As CacheItem = Nothing
                    ' Count was read once when the loop began, so each original item is taken
                    ' once: expired ones are dropped and live ones are re-added at the back of the
                    ' underlying queue. If TryTake finds nothing, AndAlso stops before outItem is
                    ' read.
                    If CacheItemList.TryTake(outItem) AndAlso outItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(outItem)
                Next

                ' Find the matching cache entry with the latest expiry
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Truncated and complete entries are both reused only when
                    ' GeneralHelpers.ExactMatch holds for SalesOrderID; with the list sorted by
                    ' descending expiry, the freshest match wins.
                    If cachedItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            Continue For
                        End If
                        CacheItem = cachedItem
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            CacheItem = cachedItem
                            Exit For
                        End If
                    End If

                Next

                ' MasterData is still Nothing only when no cached entry was chosen, so this branch
                ' is the cache miss that queries the database.
                If CacheItem.MasterData Is Nothing Then

                    ' The load time in ticks becomes the ID that CacheExists looks up.
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ValidImport)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ValidImport)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ValidImport)

                    Dim oConn As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim Data As New DataTable

                    Dim ticksstart As Long = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on every read, so this list
                    ' and the one added to the command below are separate instances, since one
                    ' SqlParameter cannot belong to two parameter collections.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as a plain Exception carrying the connection's
                        ' error text, so the general catch below finalises it.
                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        ' Call stored procedure
                        sqlCommand = New SqlCommand With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
                        sqlCommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        adp.SelectCommand = sqlCommand

                        Data.BeginLoadData()
                        adp.Fill(Data)
                        Data.EndLoadData()

                        Dim returnedrows = Data.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, only the first 500
                        ' are kept and IsMaxRows is set. If MaxRows is Nothing, the comparison
                        ' yields Nothing, which If treats as False, so nothing is trimmed.
                        If returnedrows > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            Data = Data.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        CacheItem.MasterData = Data

                        ' The item enters the cache only here, so an exception thrown before this
                        ' point leaves the cache unchanged.
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(UserError, ticksstart)

                    Catch SqlExcep As SqlException
                        CacheItem.Finalise(UserError, ticksstart, Nothing, Nothing, SqlExcep)
                    Catch ex As Exception
                        CacheItem.Finalise(UserError, ticksstart, Nothing, ex)
                    Finally
                        If oConn IsNot Nothing Then
                            oConn.CloseConn()
                        End If
                        oConn.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load returns at once and skips the max-rows handler.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If

                End If

                ' Also runs for cache hits, since IsMaxRows is stored on the cached item.
                If CacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If
                Return CacheItem

            Finally
                ' This Finally covers every path, including cache hits where the hourglass was
                ' never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry


    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Property SalesOrderID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Builds a new one-element list on each read, wrapping the current SalesOrderID as an Int
        ''' input parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)

            Get
                Dim l = New List(Of SqlParameter)

                l.AddRange(SQLParameters)

                Return l
            End Get

        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(SalesOrderID? As Integer)
            MyBase.New()
            Me.SalesOrderID = SalesOrderID
        End Sub

    End Class

    Public Module Fields

        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public IMPORTORDERLINEID As String = "IMPORTORDERLINEID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public ROWNO As String = "ROWNO"
        Public SALESORDERID As String = "SALESORDERID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public CLIENTPALLETREF As String = "CLIENTPALLETREF"
        Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"

    End Module

End Namespace
