' Serves the ClientInvoiceSummaryLine_PendingList result set from an in-memory cache keyed on six
' optional filters. It calls the stored procedure only when no cached item can be reused. Get
' prunes expired items and looks for a reusable item, latest expiry first. On a miss, it fills,
' trims and caches a new DataTable using the constructor's credentials. Whichever item is chosen
' is returned through ApplyLinq, which is given every filter except ClientID. APSV callbacks drive
' the busy indicator and the max-rows notice.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceSummaryLine_PendingList
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared across calls. Only successful fills are added, and expired items are pruned at the
    ''' start of each Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of ClientInvoiceSummaryLine_PendingList.CacheItem)

    Friend Property CacheName As String = "ClientInvoiceSummaryLine_PendingList"

    ''' <summary>
    ''' True only when exactly one cached item carries this CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Overloads Function [Get](Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal HazardousBatteryConsignmentClientID As Integer? = Nothing, Optional ByVal InvoiceLineTypeID As Integer? = Nothing, Optional ByVal ClientInvoiceGroupID As Integer? = Nothing, Optional ByVal SalesOrderID As Integer? = Nothing) As ClientInvoiceSummaryLine_PendingList.CacheItem

        Dim newItem As New ClientInvoiceSummaryLine_PendingList.CacheItem(AssetTypeID, ClientID, HazardousBatteryConsignmentClientID, InvoiceLineTypeID, ClientInvoiceGroupID, SalesOrderID)
        With newItem
            .ProcName = "usp_GetClientInvoiceSummaryLine_PendingList"
            .RootName = "ClientInvoiceSummaryLine_PendingList"
            .RootDisplayName = "ClientInvoiceSummaryLine_PendingList"
        End With

        Dim ErrorMessage As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ''Clear any out of date items
            For i As Integer = 1 To Me.CacheItemList.Count
                ' The loop count is read once. Each pass takes one item and puts it back only if
                ' it has not expired, so expired items are dropped. A failed TryTake skips that
                ' pass instead of ending the loop.
                Dim existingItem As ClientInvoiceSummaryLine_PendingList.CacheItem = Nothing
                If Me.CacheItemList.TryTake(existingItem) AndAlso existingItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(existingItem)
            Next

            ''Get most recent version of the object for this key
            For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated item holds only part of its rows, so it is reused only when all six
                ' filters pass ExactMatch.
                If existingItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(existingItem.AssetTypeID, AssetTypeID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(existingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(existingItem.InvoiceLineTypeID, InvoiceLineTypeID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(existingItem.ClientInvoiceGroupID, ClientInvoiceGroupID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID) Then Continue For
                    newItem = existingItem
                    Exit For
                Else
                    ' A full item must have the same ClientID, but any other filter stored as
                    ' Nothing acts as a wildcard. Example: an item cached for ClientID 7 with
                    ' every other filter Nothing is reused for ClientID 7 with SalesOrderID 12. An
                    ' item cached with SalesOrderID 12 is not reused for SalesOrderID 13.
                    If (existingItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.AssetTypeID, AssetTypeID)) _
                            AndAlso GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) _
                            AndAlso (existingItem.HazardousBatteryConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID)) _
                            AndAlso (existingItem.InvoiceLineTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.InvoiceLineTypeID, InvoiceLineTypeID)) _
                            AndAlso (existingItem.ClientInvoiceGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.ClientInvoiceGroupID, ClientInvoiceGroupID)) _
                            AndAlso (existingItem.SalesOrderID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID)) Then
                        newItem = existingItem
                        Exit For
                    End If
                End If
            Next

            ''Go to the DB to get if necessary
            If newItem.MasterData Is Nothing Then

                ' Reached only on a miss, since a new item has no MasterData. The item keeps the
                ' request's six filters, and the Ticks stamp becomes its CacheItemID.
                newItem.CacheItemID = Date.Now.Ticks ''Setting the current cachedate
                newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_PendingList)
                newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_PendingList)
                newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine_PendingList)

                Dim dbConn As New GALROREN.Common.DAL.Framework.Connection
                Dim sqlDA As New SqlClient.SqlDataAdapter
                Dim cachedDataTable As New DataTable

                Dim queryStarted As Long = Date.Now.Ticks

                ' Stored on the item; the command below reads SQLParameters a second time.
                newItem.Parameters = newItem.SQLParameters() ''**DEBUG PURPOSES**

                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    Dim command As New SqlClient.SqlCommand() ''Calling a proc
                    With command
                        .Connection = dbConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = newItem.QueryTimeout
                        .CommandText = newItem.ProcName
                        .Parameters.AddRange(newItem.SQLParameters().ToArray)
                    End With

                    sqlDA.SelectCommand = command
                    cachedDataTable.BeginLoadData()
                    sqlDA.Fill(cachedDataTable)
                    cachedDataTable.EndLoadData()

                    Dim cachedRowsCount As Integer = cachedDataTable.Rows.Count
                    ' This is Nothing when no row limit is configured, which the If below treats
                    ' as false. Example: MaxRows 1000 with 1200 rows returned sets IsMaxRows and
                    ' keeps only the first 1000 rows.
                    Dim isMaxRows As Boolean? = If(newItem.MaxRows Is Nothing, Nothing, (cachedRowsCount > newItem.MaxRows.Value))

                    If isMaxRows Then
                        newItem.IsMaxRows = True
                        cachedDataTable = cachedDataTable.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable()
                    End If

                    newItem.MasterData = cachedDataTable

                    ' The item is cached after a successful fill and before Finalise. An exception
                    ' skips this step, and Finalise records the error.
                    CacheItemList.Add(newItem)
                    newItem.Finalise(ErrorMessage, queryStarted)

                Catch SQLex As SqlClient.SqlException
                    newItem.Finalise(ErrorMessage, queryStarted, , , SQLex)
                Catch ex As Exception
                    newItem.Finalise(ErrorMessage, queryStarted, , ex)
                Finally
                    dbConn?.CloseConn()
                    dbConn.Dispose()
                    sqlDA.Dispose()
                End Try

                ' A failure returns the bare item without the max-rows callback or ApplyLinq.
                If newItem.Success = False Then Return newItem

            End If

            If newItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(newItem)
            End If

            ' ClientID is left out because every reused or fetched item already has the requested
            ' ClientID. The result of ApplyLinq, not newItem itself, is what the caller receives.
            Return newItem.ApplyLinq(AssetTypeID, HazardousBatteryConsignmentClientID, InvoiceLineTypeID, ClientInvoiceGroupID, SalesOrderID)

        Finally
            ' Hides the busy indicator on every exit, even on cache hits where it was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' The credentials are kept and read on every database fetch.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        MyBase.New()
        Me._appDbCredentials = appDbCredentials
    End Sub

End Class
End Namespace
