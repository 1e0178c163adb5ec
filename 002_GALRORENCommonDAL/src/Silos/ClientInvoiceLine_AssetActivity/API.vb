' Fetches asset activity invoice lines for one client invoice ID through the
' usp_GetClientInvoiceLine_AssetActivity stored procedure, caching the results in memory per API
' instance. API.Get first drops expired entries from CacheItemList, then reuses the matching entry
' with the latest expiry. Only when no entry holds data does it query the database, cap the rows
' at MaxRows and add the result to the cache. CacheItem carries the invoice ID and turns it into
' the SQL parameter list, and Fields holds column-name strings.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework.DALObj
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_AssetActivity

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Every Get call on this instance shares this collection. A BlockingCollection created
        ''' without a backing collection uses a ConcurrentQueue, so TryTake removes the oldest-added
        ''' item and Add appends at the end.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientInvoiceLine_AssetActivity"
        ''' <summary>
        ''' This is the default property, so api(id) reads it. It is True only when exactly one
        ''' cached item has that CacheItemID, so both no match and duplicate IDs give False.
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
            oCacheItem.ProcName = "usp_GetClientInvoiceLine_AssetActivity"
            oCacheItem.RootName = "ClientInvoiceLine_AssetActivity"
            oCacheItem.RootDisplayName = "ClientInvoiceLine_AssetActivity"
            Dim ErrorMessage As String = Nothing
            APSV.LastActivityDateTime = Date.Now()
            Try
                ' Purge pass. Count is read once, so each item present at the start is taken off
                ' the front once and put back at the end only if it has not expired. For example,
                ' with three items of which one has expired, the two live ones remain in their old
                ' order. If TryTake fails, item stays Nothing and AndAlso skips the expiry test.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                ' Sorting by latest expiry first makes the most recently cached match win.
                ' Matching uses ClientInvoiceID alone through GeneralHelpers.ExactMatch, and a hit
                ' returns the cached instance itself, shared with every later caller.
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
                ' On a miss, oCacheItem is still the fresh item built above. Its CacheItemID
                ' becomes the current tick count, and its timeout, expiry and row cap come from
                ' DataLayer settings keyed by this procedure.
                If oCacheItem.MasterData Is Nothing Then
                    oCacheItem.CacheItemID = Date.Now.Ticks
                    oCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetActivity)
                    oCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetActivity)
                    oCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_AssetActivity)
                    Dim oConnection As New Framework.Connection
                    Dim oCommand As SqlCommand
                    Dim oDataAdapter As New SqlDataAdapter
                    Dim oDataTable As New DataTable
                    Dim SearchStartDateTime As Long = Date.Now.Ticks
                    oCacheItem.Parameters = oCacheItem.SQLParameters
                    Try
                        ' The hourglass is shown only when the database is queried, but the outer
                        ' Finally hides it on every path, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so it reaches the same Catch
                        ' and Finalise handling as query errors.
                        If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConnection.ConnectionError)
                        End If
                        oCommand = New SqlCommand With {
                    .Connection = oConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = oCacheItem.QueryTimeout,
                    .CommandText = oCacheItem.ProcName
                    }
                        oCommand.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
                        oDataAdapter.SelectCommand = oCommand
                        oDataTable.BeginLoadData()
                        oDataAdapter.Fill(oDataTable)
                        oDataTable.EndLoadData()
                        ' Row cap example: with MaxRows 500 and 620 rows returned, the first 500
                        ' are kept and IsMaxRows is set. With a MaxRows of zero, Take yields
                        ' nothing and CopyToDataTable throws on an empty sequence, which the
                        ' general Catch receives.
                        If oDataTable.Rows.Count > oCacheItem.MaxRows Then
                            oCacheItem.IsMaxRows = True
                            oDataTable = oDataTable.AsEnumerable.Take(oCacheItem.MaxRows).CopyToDataTable
                        End If
                        oCacheItem.MasterData = oDataTable
                        ' The item is cached only after Fill succeeds, so a failed query caches
                        ' nothing and the next call queries again.
                        CacheItemList.Add(oCacheItem)
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, Nothing, Nothing, False)
                    Catch exSQL As SqlException
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, Nothing, exSQL, False)
                    Catch ex As Exception
                        oCacheItem.Finalise(ErrorMessage, SearchStartDateTime, Nothing, ex, Nothing, False)
                    Finally
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        oDataAdapter.Dispose()
                    End Try
                    If Not oCacheItem.Success Then Return oCacheItem
                End If
                ' Cache hits reach this line too, so a truncated cached result raises the handler
                ' on every reuse.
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
        ''' <summary>
        ''' Every read builds a new one-entry list holding an Int input parameter named
        ''' ClientInvoiceID with the property's current value.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
            End Get
        End Property
        ''' <summary>
        ''' Each call returns a new list copied from SQLParameters, so a caller can extend it
        ''' without affecting another caller's list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim lp As New List(Of SqlParameter)
                lp.AddRange(SQLParameters)
                Return lp
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ClientInvoiceID As Integer?)
            Me.ClientInvoiceID = ClientInvoiceID
        End Sub
    End Class

    Public Module [Fields]
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
        Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ITEMQTY As String = "ITEMQTY"
        Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
        Public PROCESSEDDATE As String = "PROCESSEDDATE"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public SERVICEITEMFULLNAME As String = "SERVICEITEMFULLNAME"
        Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
        Public CLIENTPRICE As String = "CLIENTPRICE"
        Public CERTIFICATENOTEXT As String = "CERTIFICATENOTEXT"
    End Module
End Namespace
