' Serves the status configuration rows returned by usp_System_GetConfig_MainStatus, with an
' in-memory cache of earlier results kept per API instance. Get prunes expired entries from
' CacheItemList, reuses the newest entry whose DBUserID matches, and otherwise fills a DataTable
' from the stored procedure. A fresh result is cut to the data layer's row limit, stored in the
' cache and finalised. The APSV busy indicator is shown only around the database call, but it is
' hidden on every exit. CacheItem builds the procedure parameters from DBUserID.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Config_MainStatus
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by Get and CacheExists. A BlockingCollection with no backing store given wraps a
        ''' ConcurrentQueue, so TryTake removes the oldest entry and Add appends to the end.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Config_MainStatus"

        ''' <summary>
        ''' True only when exactly one cached item has this id; no match or a duplicate id both give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly loaded CacheItem for DBUserID. Failures come back as an
        ''' unsuccessful result through Finalise rather than as exceptions.
        ''' </summary>
        Public Function [Get](Optional DBUserID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(DBUserID) With {
                .ProcName = "usp_System_GetConfig_MainStatus",
                .RootName = "Config_MainStatus",
                .RootDisplayName = "Config_MainStatus"
            }
            Dim ExportID As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                'First remove any stale items from the cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Count is read once before the loop, so each item present at the start is
                    ' taken once from the front. It is re-queued at the back only if it has not
                    ' expired yet, which leaves every live item in place after one full pass.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Now try to find a suitable cache item to return
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Both branches do the same thing: an item is picked only when
                    ' GeneralHelpers.ExactMatch accepts its DBUserID. The descending expiry order
                    ' makes the freshest such item win.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then Continue For
                        result = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                'Make a call to the database for the data
                If result.MasterData Is Nothing Then

                    ' A cache hit carries the MasterData it was stored with, so only a result
                    ' without data reaches this block. The tick count gives the new entry the id
                    ' that CacheExists looks for.
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_MainStatus)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_MainStatus)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_MainStatus)
                    Dim con As New Connection
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim Started As Long = Date.Now.Ticks
                    ' SQLParameters builds new objects on each read. The list kept on the result
                    ' is therefore separate from the one attached to the command below.
                    result.Parameters = result.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)

                        Dim cmd As New SqlCommand With {
                            .Connection = con.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim ActualRows As Integer = dt.Rows.Count
                        ' If MaxRows is Nothing, the comparison is Nothing and counts as False, so
                        ' nothing is cut. Example: 1200 rows with MaxRows 1000 keeps the first
                        ' 1000 rows and sets IsMaxRows.
                        If ActualRows > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' Only a successful fill reaches the cache; both Catch paths skip this
                        ' Add.
                        CacheItemList.Add(result)
                        result.Finalise(ExportID, Started, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        result.Finalise(ExportID, Started, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(ExportID, Started, Nothing, ex, Nothing, False)
                    Finally
                        If con IsNot Nothing Then con.CloseConn()
                        con.Dispose()
                        da.Dispose()

                    End Try
                    ' A failed load returns here without raising HandleDALIsMaxRows; the outer
                    ' Finally still hides the indicator.
                    If Not result.Success Then Return result
                End If

                ' This also runs for a cache hit that was cut when it was first loaded.
                If result.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result

            Finally
                ' Runs on every path, including cache hits that never showed the indicator.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property DBUserID As Integer?

        ''' <summary>
        ''' Each read gives a new list holding one Int input parameter that carries DBUserID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a new list, so the two properties return separate lists.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(DBUserID As Integer?)
            MyBase.New()

            Me.DBUserID = DBUserID
        End Sub


    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Each field holds its own name as its value, in upper case.
    ''' </summary>
    Public Module Fields
        Public BUILDVERSION As String = "BUILDVERSION"
        Public DBUSERID As String = "DBUSERID"
        Public DEPLOYMENTDATETIME As String = "DEPLOYMENTDATETIME"
        Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
        Public ISCOMPOSITEACTIVE As String = "ISCOMPOSITEACTIVE"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public LOGOUTNOTES As String = "LOGOUTNOTES"
        Public MAJORVERSION As String = "MAJORVERSION"
        Public MINORVERSION As String = "MINORVERSION"

    End Module

End Namespace
