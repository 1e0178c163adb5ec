' Serves client-price simple-list rows from an in-memory cache and runs the stored procedure only
' when no live cached item can answer the request. Get first drops expired items from the shared
' collection, then scans the rest newest-first for an item whose keys fit the request. If none
' fits, it fills a new item from the database, trims it to MaxRows and caches it. Either way the
' result comes from CacheItem.ApplyLinq as a new item with its own table. The one exception is a
' failed fetch, which returns the request item unfiltered.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPrice_SimpleList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; a BlockingCollection allows concurrent take and
    ''' add.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPrice_SimpleList"

    Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' Ids come from DateTime.Now.Ticks when an item is fetched, so this is true only when
            ' exactly one cached item has that id.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A Nothing argument means no filter on that key; matching and ApplyLinq both rely on this.
    ''' </summary>
    Public Function [Get](Optional ByVal AssetModelID As Int32? = Nothing, Optional ByVal AssetTypeID As Int32? = Nothing, Optional ByVal ClientID As Int32? = Nothing, Optional ByVal HazardGroupID As Int32? = Nothing, Optional ByVal InvoiceLineTypeID As Int32? = Nothing, Optional ByVal SmartMeterGroupID As Int32? = Nothing) As CacheItem
        Dim lCached As CacheItem = Nothing
        ' Starts as the request; if no cached item matches, it is filled and becomes the new cache
        ' entry.
        Dim wCachedItem As New CacheItem(AssetModelID, AssetTypeID, ClientID, HazardGroupID, InvoiceLineTypeID, SmartMeterGroupID)
        wCachedItem.ProcName = "usp_GetClientPrice_SimpleList"
        wCachedItem.RootName = "ClientPrice_SimpleList"
        wCachedItem.RootDisplayName = "ClientPrice_SimpleList"

        Dim lCallingProc As String = Nothing

        APSV.LastActivityDateTime = System.DateTime.Now

        Try
            'expire any cached items no longer in cache
            For i As Integer = 1 To CacheItemList.Count
                'Item migth have already been added to another threads CacheItemList
                Dim item As CacheItem = Nothing
                ' Each item is taken once and put back only if it has not expired. The loop bound
                ' is read once, so re-added items are not visited again. If another thread empties
                ' the collection first, TryTake fails and AndAlso skips the add.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            'find a match
            For Each item In (From cItem In CacheItemList Order By cItem.ExpiryDateTime Descending)
                ' A truncated item holds only the first MaxRows rows for its exact keys, so local
                ' filtering could miss rows; every key must match.
                If item.IsMaxRows Then
                    'we have to have an exact match
                    If Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) _
                            OrElse Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) _
                            OrElse Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
                            OrElse Not GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID) _
                            OrElse Not GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) _
                            OrElse Not GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) _
                        Then
                        Continue For
                    End If
                    wCachedItem = item
                    Exit For

                Else
                    'Parameters are optional so we need to ensure that we match on those that are present
                    If (item.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) _
                            AndAlso (item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) _
                            AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
                            AndAlso (item.HazardGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID)) _
                            AndAlso GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) _
                            AndAlso (item.SmartMeterGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID)) _
                        Then
                        ' A Nothing key in the cached item means that column was fetched
                        ' unfiltered, so ApplyLinq can narrow it later. ClientID and
                        ' InvoiceLineTypeID must always match because ApplyLinq never filters
                        ' them. For example, an item cached for client 5 and line type 2 can serve
                        ' a request for client 5, line type 2 and asset type 7.
                        wCachedItem = item
                        Exit For
                    End If

                End If
            Next


            ' MasterData is still Nothing only when no cached item matched, because items are
            ' added to the cache after their data is set.
            If wCachedItem.MasterData Is Nothing Then

                wCachedItem.CacheItemID = DateTime.Now.Ticks
                wCachedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice_SimpleList)
                wCachedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice_SimpleList)
                ' Timeout, expiry and row limit are looked up per procedure on every fetch.
                wCachedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice_SimpleList)

                Dim lConn As New DAL.Framework.Connection
                Dim cmd As SqlCommand = Nothing
                Dim adp As New SqlDataAdapter
                Dim newData As New DataTable
                Dim localProcID As Int64 = DateTime.Now.Ticks


                ' SQLParameters builds a new list on each read, so the parameters added to the
                ' command below are different objects from the ones kept here.
                wCachedItem.Parameters = wCachedItem.SQLParameters


                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception and is reported through the general Catch
                    ' below.
                    If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(lConn.ConnectionError)
                    End If

                    cmd = New SqlCommand() With {.Connection = lConn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = wCachedItem.QueryTimeout, .CommandText = wCachedItem.ProcName}
                    cmd.Parameters.AddRange(wCachedItem.SQLParameters.ToArray())
                    adp.SelectCommand = cmd

                    ' Suspends notifications and constraint checks while Fill loads rows, then
                    ' restores them.
                    newData.BeginLoadData()
                    adp.Fill(newData)
                    newData.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, the item is flagged and
                    ' keeps the first 500 rows. If MaxRows is Nothing, the comparison gives
                    ' Nothing, which If treats as False, so no rows are trimmed.
                    If newData.Rows.Count > wCachedItem.MaxRows Then
                        wCachedItem.IsMaxRows = True
                        newData = newData.AsEnumerable.Take(wCachedItem.MaxRows.Value).CopyToDataTable
                    End If
                    wCachedItem.MasterData = newData
                    CacheItemList.Add(wCachedItem)
                    wCachedItem.Finalise(lCallingProc, localProcID, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A SqlException and a general exception go into separate Finalise arguments.
                    wCachedItem.Finalise(lCallingProc, localProcID, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    wCachedItem.Finalise(lCallingProc, localProcID, Nothing, ex, Nothing, False)

                Finally
                    If lConn IsNot Nothing Then
                        lConn.CloseConn()
                    End If
                    lConn.Dispose()
                    adp.Dispose()
                End Try

                ' A failed item is returned as it is, skipping ApplyLinq.
                If Not wCachedItem.Success Then
                    lCached = wCachedItem
                    Return lCached
                End If
            End If

            ' Raised for both newly fetched and matched truncated items.
            If wCachedItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(wCachedItem)
            End If

            ' Only the four keys ApplyLinq can filter locally are passed; the other two already
            ' matched.
            lCached = wCachedItem.ApplyLinq(AssetModelID, AssetTypeID, HazardGroupID, SmartMeterGroupID)

        Finally
            ' Runs on every call, including the early return, though the hourglass is shown only
            ' on the fetch path.
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return lCached

    End Function

End Class

End Namespace
