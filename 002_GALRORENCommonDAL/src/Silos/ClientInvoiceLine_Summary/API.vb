Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_Summary
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by all calls on this API instance; BlockingCollection allows concurrent adds.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientInvoiceLine_Summary"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is true only for exactly one entry with this ID; duplicates read as absent.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' HasClientPrice and HasNoClientPrice default to False, which the superset check treats as
        ''' no filter.
        ''' </summary>
        Public Function [Get](Optional ProcessedFromDate As Date? = Nothing, Optional ProcessedToDate As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional ClientPriceID As Integer? = Nothing, Optional HasClientPrice As Boolean = False, Optional HasNoClientPrice As Boolean = False, Optional HazardGroupID As Integer? = Nothing, Optional InvoiceLineTypeID As Integer? = Nothing, Optional SmartMeterGroupID As Integer? = Nothing, Optional ClientInvoiceID As Integer? = Nothing, Optional HazardousBatteryConsignmentClientID As Integer? = Nothing) As Silos.ClientInvoiceLine_Summary.CacheItem
            Dim res As New Silos.ClientInvoiceLine_Summary.CacheItem(ProcessedFromDate, ProcessedToDate, AssetModelID, AssetTypeID, ClientID, ClientPriceID, HasClientPrice, HasNoClientPrice, HazardGroupID, InvoiceLineTypeID, SmartMeterGroupID, ClientInvoiceID, HazardousBatteryConsignmentClientID)
            res.ProcName = "usp_GetClientInvoiceLine_Summary"
            res.RootName = "ClientInvoiceLine_Summary"
            res.RootDisplayName = "ClientInvoiceLine_Summary"

            Dim errorLogID As String = Nothing

            ' This is stamped before the cache lookup, so cache hits also count as activity.
            APSV.LastActivityDateTime = Date.Now
            Try

                'Remove out of date items from cache
                For n As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If Not CacheItemList.TryTake(item) Then Exit For
                    If item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                Dim matchingItem As CacheItem
                'Find cache item with max expiry date/time
                For Each matchingItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
                    ' A capped entry holds only the first MaxRows rows, so a broader query could
                    ' be missing rows. It is reused only when every parameter matches exactly, and
                    ' never as a superset.
                    If matchingItem.IsMaxRows Then
                        'IsMaxRows is only set if MaxRows limit break was detected when cache item was first retrieved from database. 
                        'So this code block will only execute when parameters are an exact match – due to MaxRows limit break
                        '2020.06.29 - also need to exclude results where there is another cacheList item that includes this as a subset, but has expired. If that is the case, we should retrieve a fresh up-to-date version of the data
                        If Not GeneralHelpers.ExactMatch(matchingItem.ProcessedFromDate, ProcessedFromDate) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.ProcessedToDate, ProcessedToDate) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.AssetModelID, AssetModelID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.AssetTypeID, AssetTypeID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.ClientID, ClientID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.ClientPriceID, ClientPriceID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.HasClientPrice, HasClientPrice) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.HasNoClientPrice, HasNoClientPrice) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.HazardGroupID, HazardGroupID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.InvoiceLineTypeID, InvoiceLineTypeID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.SmartMeterGroupID, SmartMeterGroupID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.ClientInvoiceID, ClientInvoiceID) _
                            OrElse Not GeneralHelpers.ExactMatch(matchingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID) _
                            Then
                            Continue For
                        Else
                            res = matchingItem
                            Exit For
                        End If
                    End If

                    ' Dates and ClientID must match exactly, while other filters on the cached
                    ' entry accept Nothing or False as "unfiltered". ApplyLinq receives neither
                    ' dates nor ClientID, so those must already agree here.
                    If GeneralHelpers.ExactMatch(matchingItem.ProcessedFromDate, ProcessedFromDate) _
AndAlso GeneralHelpers.ExactMatch(matchingItem.ProcessedToDate, ProcessedToDate) Then

                        'Find cache item where this item is a superset of some or all parameters
                        If (matchingItem.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.AssetModelID, AssetModelID)) _
AndAlso (matchingItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.AssetTypeID, AssetTypeID)) _
AndAlso GeneralHelpers.ExactMatch(matchingItem.ClientID, ClientID) _
AndAlso (matchingItem.ClientPriceID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.ClientPriceID, ClientPriceID)) _
AndAlso (Not matchingItem.HasClientPrice OrElse matchingItem.HasClientPrice = HasClientPrice) _
AndAlso (Not matchingItem.HasNoClientPrice OrElse matchingItem.HasNoClientPrice = HasNoClientPrice) _
AndAlso (matchingItem.HazardGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.HazardGroupID, HazardGroupID)) _
AndAlso (matchingItem.InvoiceLineTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.InvoiceLineTypeID, InvoiceLineTypeID)) _
AndAlso (matchingItem.SmartMeterGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.SmartMeterGroupID, SmartMeterGroupID)) _
AndAlso (matchingItem.ClientInvoiceID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.ClientInvoiceID, ClientInvoiceID)) _
AndAlso (matchingItem.HazardousBatteryConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(matchingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID)) _
Then
                            ' The reused entry may hold more rows than requested; ApplyLinq
                            ' narrows it before returning.
                            res = matchingItem
                            Exit For
                        End If
                    End If

                Next

                ' MasterData is still Nothing only when no cached entry was taken, because cached
                ' entries always carry MasterData.
                If res.MasterData Is Nothing Then
                    ' This is the ID that CacheExists looks up.
                    res.CacheItemID = Date.Now.Ticks
                    ' The same key drives timeout, expiry and row cap for this procedure.
                    res.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_Summary)
                    res.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_Summary)
                    res.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_Summary)

                    Dim appConn As New Connection

                    Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim sqlAdp As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' This ties together every Finalise call for this one command.
                    Dim callID = Date.Now.Ticks 'Used to correlate the various exceptions for the same SQL call in the command object


                    'Updated 2023.11.20 - previous code was pointing to fields, so was constantly updating the same field(s). SQLParameters are added to only when the properties are first retrieved. Which meant that sometimes the added parameters were not the currently required parameters. Change is to create via SQLParameters which guarantees the creation of new parameter(s) each time this code runs.
                    res.Parameters = res.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not appConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(appConn.ConnectionError)
                        Else
                            sqlCmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = appConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = res.QueryTimeout, .CommandText = res.ProcName}
                            ' A SqlParameter can belong to only one command's collection, so each
                            ' call needs a newly built set.
                            sqlCmd.Parameters.AddRange(res.SQLParameters.ToArray)

                            sqlAdp.SelectCommand = sqlCmd
                            ' Suspends notifications, index maintenance and constraints while
                            ' filling, then EndLoadData restores them.
                            dt.BeginLoadData()

                            sqlAdp.Fill(dt)
                            dt.EndLoadData()

                            'Handle MaxRows Limit Break Exceptions
                            If dt.Rows.Count > res.MaxRows Then
                                ' For example, with MaxRows 5000 and 5003 rows fetched, the first
                                ' 5000 are kept in fill order and the entry is flagged.
                                res.IsMaxRows = True
                                dt = dt.AsEnumerable.Take(res.MaxRows).CopyToDataTable
                            End If

                            res.MasterData = dt
                            ' Entries are added only after a successful fill, so failed queries
                            ' are never cached.
                            CacheItemList.Add(res)

                            res.Finalise(errorLogID, callID)

                        End If

                    Catch ex As Microsoft.Data.SqlClient.SqlException

                        res.Finalise(errorLogID, callID, Nothing, Nothing, ex)

                    Catch ex As Exception

                        res.Finalise(errorLogID, callID, Nothing, ex)

                    Finally

                        If appConn IsNot Nothing Then appConn.CloseConn()
                        appConn.Dispose()
                        sqlAdp.Dispose()

                    End Try

                    ' On failure the unfiltered item returns directly, and neither the MaxRows
                    ' handler nor ApplyLinq runs.
                    If res.Success = False Then
                        Return res
                    End If
                End If

                ' This runs for cache hits as well, so every call served from a capped entry
                ' raises it again.
                If res.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(res)

                'Return a new object that matches the parameters requested by the calling client,
                'So that only requested rows are sent over the wire
                Return res.ApplyLinq(AssetModelID, AssetTypeID, ClientPriceID, HasClientPrice, HasNoClientPrice, HazardGroupID, InvoiceLineTypeID, SmartMeterGroupID, ClientInvoiceID, HazardousBatteryConsignmentClientID)
            Finally
                ' This is in the outer Finally, so it also runs on cache hits and early returns
                ' where ShowDALHourGlass was never invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

End Namespace
