' Returns the invoice recipient list for an optional client, serving it from an in-memory cache
' when possible and otherwise running a stored procedure. Each Get call first drops expired cache
' entries, then looks for a live entry whose ClientID matches exactly, checking those with the
' latest expiry first. On a miss it reads the timeout, expiry and row cap from the data layer
' settings, fills a DataTable, trims it to the cap and caches the result. Hourglass and max-rows
' callbacks on APSV let the host react.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Contact_InvoiceRecipientList
    Public Class API

        ''' <summary>
        ''' Shared by every Get call on this instance; entries leave only through the expiry purge
        ''' at the start of Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Contact_InvoiceRecipientList"
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Returns True only when exactly one cached entry has this ID, so no match or a duplicate
        ''' ID both give False.
        ''' </summary>
        Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

            Dim udt As New CacheItem(ClientID)
            udt.ProcName = "usp_GetContact_InvoiceRecipientList"
            udt.RootName = "Contact_InvoiceRecipientList"
            udt.RootDisplayName = "Contact_InvoiceRecipientList"
            Dim errorText As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' With the collection's default queue order, taking Count items and re-adding the
                ' unexpired ones visits each entry once and keeps the survivors.
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Both branches apply the same ClientID test, so a truncated entry is reused just
                ' like a complete one.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                            udt = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                            udt = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' A cache hit already has MasterData, so only a miss reaches the database.
                If udt.MasterData Is Nothing Then

                    ' Creation time in ticks becomes the entry's ID, the value CacheExists looks
                    ' for.
                    udt.CacheItemID = Date.Now.Ticks
                    udt.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_InvoiceRecipientList)
                    udt.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_InvoiceRecipientList)
                    udt.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_InvoiceRecipientList)

                    Dim dac As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim tmrStarted As Long = Date.Now.Ticks
                    udt.Parameters = udt.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not dac.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then _
                            Throw New Exception(dac.ConnectionError)
                        cmd = New SqlClient.SqlCommand With {.Connection = dac.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = udt.QueryTimeout, .CommandText = udt.ProcName}
                        cmd.Parameters.AddRange(udt.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' Suspends notifications and constraint checks while Fill loads rows, then
                        ' applies them once.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and the entry is flagged as truncated.
                        If dt.Rows.Count > udt.MaxRows Then
                            udt.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(udt.MaxRows).CopyToDataTable
                        End If

                        udt.MasterData = dt
                        ' The entry is cached before Finalise runs, so later calls can find it.
                        CacheItemList.Add(udt)
                        udt.Finalise(errorText, tmrStarted)
                    Catch ex As SqlClient.SqlException
                        udt.Finalise(errorText, tmrStarted, , , ex)
                    Catch ex As Exception
                        udt.Finalise(errorText, tmrStarted, , ex)
                    Finally
                        dac?.CloseConn()
                        dac.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed query is returned at once and the max-rows callback is skipped.
                    If Not udt.Success Then
                        Return udt
                    End If

                End If

                ' The flag is stored on the cached entry, so every later hit on it raises this
                ' callback again.
                If udt.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(udt)
                End If

                Return udt
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
