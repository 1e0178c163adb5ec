' Loads the full VAT type list through a parameterless stored procedure and keeps it in an
' expiring in-memory cache. Get removes expired entries, reuses the cached item with the latest
' expiry if one remains, and otherwise queries, caps the rows at the configured maximum and caches
' the result. No save or delete exists for VAT types and CacheExpiry has no members, so in this
' code entries leave the cache only through Get's expiry pass. Get stamps
' APSV.LastActivityDateTime and always invokes the hide-hourglass callback on exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.VATType
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Properties"
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "VATType"
#End Region

#Region "Methods"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID.
                Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Since the query takes no filter, any unexpired cached item can serve every call.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim result As New CacheItem()
            result.ProcName = "usp_GetVATType"
            result.RootName = "VATType"
            result.RootDisplayName = "VATType"
            Dim errLocation As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                'expire cacheitems that have passed their expiry date
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredCacheItem As CacheItem = Nothing
                    ' Takes each item from the front once and re-adds only those whose expiry is
                    ' still in the future.
                    If CacheItemList.TryTake(expiredCacheItem) AndAlso expiredCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredCacheItem)
                Next

                'Look for a non-expired cacheItem in the cache 
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' The first item in latest-expiry-first order is reused without any matching
                    ' check.
                    result = cachedItem
                    Exit For
                Next

                'get fresh data if required
                If result.MasterData Is Nothing Then
                    'assign unique ticks for this cache item
                    result.CacheItemID = DateTime.Now.Ticks
                    ' Per-procedure timeout, cache lifetime and row cap come from APSV.DataLayer.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVATType)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVATType)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVATType)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks
                    'refresh the input params in case they are outdated
                    result.Parameters = result.SQLParameters

                    Try
                        'show hourglass
                        APSV.ShowDALHourGlass?.Invoke()

                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = result.QueryTimeout
                        cmd.CommandText = result.ProcName

                        'add all input params
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        'check that number of rows returned does not exceed maximum number configured
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' Cached only after a successful fill, so failed loads are retried on the
                        ' next call.
                        CacheItemList.Add(result)

                        result.Finalise(errLocation, start)

                    Catch ex As SqlException
                        result.Finalise(errLocation, start, sqlException:=ex)
                    Catch ex As Exception
                        result.Finalise(errLocation, start, exception:=ex)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' Returns before the max-rows callback when the load failed.
                    If result.Success = False Then Return result
                End If

                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

#End Region

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Always an empty list, so the procedure is called with no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                Return result
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                'add any parameters that are not sent to SQL
                Return result
            End Get
        End Property
    End Class
End Namespace
