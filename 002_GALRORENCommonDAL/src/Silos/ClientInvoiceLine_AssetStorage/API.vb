' Fetches asset storage invoice lines for one client invoice ID by calling
' usp_GetClientInvoiceLine_AssetStorage, with the same cache-then-query flow as the asset activity
' API. Get first drops expired CacheItem entries and looks for a match on ClientInvoiceID. Only on
' a miss does it open a connection, fill a DataTable, trim it to MaxRows and store it. CacheItem
' turns the ID into the parameter list, and Fields lists this data's column-name strings.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework.DALObj
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_AssetStorage

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' This cache belongs to the API instance, so separate instances never share entries. With
        ''' its default queue backing, items leave from the front and rejoin at the back.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientInvoiceLine_AssetStorage"
        ''' <summary>
        ''' Read as api(id). It gives False when zero items or more than one item carry the ID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
            End Get
        End Property
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem
            Dim oCacheItem As New CacheItem(ClientInvoiceID)
            oCacheItem.ProcName = "usp_GetClientInvoiceLine_AssetStorage"
            oCacheItem.RootName = "ClientInvoiceLine_AssetStorage"
            oCacheItem.RootDisplayName = "ClientInvoiceLine_AssetStorage"
            Dim ErrorMessage As String = Nothing
            ' The activity time is stamped before any cache work, so every call updates it,
            ' whether it hits, misses or fails.
            APSV.LastActivityDateTime = Date.Now()
            Try
                ' The loop runs the Count taken at its start. Each original item is dequeued once
                ' and re-added only while ExpiryDateTime is still in the future, which leaves only
                ' live entries.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                ' The entry with the latest expiry is checked first. Both branches match only on
                ' ClientInvoiceID, and the first match replaces the fresh item with the shared
                ' cached object.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                            oCacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                            oCacheItem = item
                            Exit For
                        End If
                    End If
                Next
                ' A fresh item has no MasterData, so this test separates a miss from a usable hit.
                If oCacheItem.MasterData Is Nothing Then
                    oCacheItem.CacheItemID = Date.Now.Ticks
                    oCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetStorage)
                    oCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetStorage)
                    oCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetStorage)
                    Dim oConnection As New Framework.Connection
                    Dim oCommand As SqlCommand
                    Dim oDataAdapter As New SqlDataAdapter
                    Dim oDataTable As New DataTable
                    Dim SearchStartDateTime As Long = Date.Now.Ticks
                    ' Parameters keeps a list built by one read of SQLParameters, and the command
                    ' gets a list from another read.
                    oCacheItem.Parameters = oCacheItem.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConnection.ConnectionError)
                        End If
                        ' The command runs as a stored procedure, named by ProcName and bounded by
                        ' the configured QueryTimeout.
                        oCommand = New SqlCommand With {
                    .Connection = oConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = oCacheItem.QueryTimeout,
                    .CommandText = oCacheItem.ProcName
                    }
                        oCommand.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
                        oDataAdapter.SelectCommand = oCommand
                        ' Change notifications, index upkeep and constraint checks pause while
                        ' Fill loads rows, and resume at EndLoadData.
                        oDataTable.BeginLoadData()
                        oDataAdapter.Fill(oDataTable)
                        oDataTable.EndLoadData()
                        ' Only a count strictly above MaxRows truncates. With MaxRows 200, a
                        ' result of exactly 200 rows stays whole and unflagged, while 201 rows are
                        ' cut to 200 and flagged.
                        If oDataTable.Rows.Count > oCacheItem.MaxRows Then
                            oCacheItem.IsMaxRows = True
                            oDataTable = oDataTable.AsEnumerable.Take(oCacheItem.MaxRows).CopyToDataTable
                        End If
                        ' The table, possibly trimmed, is stored before the item joins the cache,
                        ' so later hits return the same trimmed rows.
                        oCacheItem.MasterData = oDataTable
                        CacheItemList.Add(oCacheItem)
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, Nothing, Nothing, False)
                    Catch exSQL As SqlException
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, Nothing, exSQL, False)
                    Catch ex As Exception
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Cleanup runs whether Fill succeeded or threw. It closes and then
                        ' disposes the connection, and disposes the adapter.
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        oDataAdapter.Dispose()
                    End Try
                    ' A failed call returns at once, so the max-rows handler never sees it.
                    If Not oCacheItem.Success Then Return oCacheItem
                End If
                ' Both fresh and cached truncated results pass to the optional handler. When the
                ' handler is unset, ?. does nothing.
                If oCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(oCacheItem)
                Return oCacheItem
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem
        Public Property ClientInvoiceID As Integer?
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' This list is rebuilt on each read from the current ClientInvoiceID, so changing
                ' the property alters the next query's parameter.
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
            End Get
        End Property
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                ' The copy is built fresh on every call, so callers cannot alter one another's
                ' parameter list.
                Dim lp As New List(Of SqlParameter)
                lp.AddRange(SQLParameters)
                Return lp
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Before the ID is stored, the base class's parameterless constructor runs implicitly.
        ''' </summary>
        Public Sub New(ClientInvoiceID As Integer?)
            Me.ClientInvoiceID = ClientInvoiceID
        End Sub
    End Class

    ''' <summary>
    ''' These are column names for this procedure's data. Some, such as ISRHD and
    ''' LASTASSETSTATUSNAME, are absent from the ClientInvoiceLine Fields module.
    ''' </summary>
    Public Module [Fields]
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
        Public COMPOSITEENDDATE As String = "COMPOSITEENDDATE"
        Public COMPOSITESTARTDATE As String = "COMPOSITESTARTDATE"
        Public FROMDATE As String = "FROMDATE"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ISRHD As String = "ISRHD"
        Public ITEMQTY As String = "ITEMQTY"
        Public LASTSTOCKLOCATIONNAME As String = "LASTSTOCKLOCATIONNAME"
        Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
        Public NOOFDAYS As String = "NOOFDAYS"
        Public TODATE As String = "TODATE"
        Public CLIENTPRICE As String = "CLIENTPRICE"
        Public LASTASSETSTATUSNAME As String = "LASTASSETSTATUSNAME"
        Public ISHAZARDOUSBATTERYANDDESTRUCTIONAPPROVED As String = "ISHAZARDOUSBATTERYANDDESTRUCTIONAPPROVED"
    End Module
End Namespace
