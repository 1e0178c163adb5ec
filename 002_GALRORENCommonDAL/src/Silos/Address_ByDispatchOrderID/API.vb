' Reads addresses for a client and dispatch order from a stored procedure, with a per-instance
' cache in front of it. Get drops expired CacheItems and reuses the latest-expiring live item that
' matches on both keys. Only on a miss does it query the database, cap the rows at MaxRows and add
' the item to CacheItemList. Outcomes are recorded through Finalise on the returned item.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Address_ByDispatchOrderID

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address_ByDispatchOrderID"
    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match, or two items stamped in the
    ''' same tick, gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Function [Get](
                        Optional ClientID As Integer? = Nothing,
                        Optional DispatchOrderID As Integer? = Nothing
                         ) As CacheItem

      Dim result As New CacheItem(ClientID, DispatchOrderID)
      result.ProcName = "usp_GetAddress_ByDispatchOrderID"
      result.RootName = "Address_ByDispatchOrderID"
      result.RootDisplayName = "Address_ByDispatchOrderID"
      Dim information As String = Nothing
      LastActivityDateTime = Date.Now

      Try

        ' Items are drained into a separate list and re-added afterwards; putting live items
        ' straight back inside the TryTake loop would let it take them again forever.
        Dim liveItems As New List(Of CacheItem)
        Dim takenItem As CacheItem = Nothing
        While CacheItemList.TryTake(takenItem)
          If takenItem.ExpiryDateTime > Date.Now Then liveItems.Add(takenItem)
        End While
        For Each liveItem In liveItems
          CacheItemList.Add(liveItem)
        Next

        ' Latest expiry comes first: with matches expiring at 10:05 and 10:20, the 10:20 one is
        ' returned. Both IsMaxRows branches take the first item that matches both keys.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If Not (cachedItem.ClientID.ExactMatch(ClientID) AndAlso
               cachedItem.DispatchOrderID.ExactMatch(DispatchOrderID)
                           ) Then
              Continue For
            Else
              result = cachedItem
              Exit For
            End If
          Else
            If cachedItem.ClientID.ExactMatch(ClientID) AndAlso
               cachedItem.DispatchOrderID.ExactMatch(DispatchOrderID) Then
              result = cachedItem
              Exit For
            End If
          End If
        Next

        ' Items get MasterData before they are cached, so Nothing here means no live match was
        ' found.
        If result.MasterData Is Nothing Then
          result.CacheItemID = Date.Now.Ticks
          result.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress_ByDispatchOrderID)
          result.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress_ByDispatchOrderID)
          result.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress_ByDispatchOrderID)
          Dim conn As New Connection
          Dim comm As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procExecStartTicks As Long = Date.Now.Ticks
          result.Parameters = result.SQLParameters

          Try
            ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(
                                  _appDbCredentials.Server,
                                  _appDbCredentials.Database,
                                  _appDbCredentials.UserName,
                                  _appDbCredentials.Password
                                ) Then
              Throw New Exception(conn.ConnectionError)
            End If

            comm = New SqlCommand With {.Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = result.QueryTimeout,
                                        .CommandText = result.ProcName
                            }

            ' Reads SQLParameters again, running CreateParameter anew, instead of reusing the
            ' objects stored in result.Parameters.
            comm.Parameters.AddRange(result.SQLParameters.ToArray)
            adp.SelectCommand = comm
            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count
            ' With MaxRows 500 and 612 rows returned, IsMaxRows is set and only the first 500 rows
            ' are kept.
            If rowCount > result.MaxRows Then
              result.IsMaxRows = True
#Enable Warning BC42016 ' Conversion from 'Integer?' to 'Integer' is not allowed.
              dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
#Disable Warning BC42016 ' Conversion from 'Integer?' to 'Integer' is not allowed.
            End If

            result.MasterData = dt
            ' Reached only after a successful fill, so failed queries are not cached and the next
            ' call tries the database again.
            CacheItemList.Add(result)
            result.Finalise(information, procExecStartTicks)
          Catch ex As SqlException
            ' SqlException must come before the general catch, which would otherwise take it.
            ' Other errors, including a failed open, go in Finalise's fourth argument.
            result.Finalise(information, procExecStartTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            result.Finalise(information, procExecStartTicks, Nothing, ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adp.Dispose()
          End Try
          If Not result.Success Then Return result
        End If

        If result.IsMaxRows Then HandleDALIsMaxRows?.Invoke(result)

        Return result
      Finally
        ' Runs on every path, cache hits included, although ShowDALHourGlass is only invoked on a
        ' miss.
        HideDALHourGlass?.Invoke()
      End Try

    End Function
  End Class

End Namespace
