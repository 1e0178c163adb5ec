' Returns rows from a stored procedure looked up by asset serial number and consignment client,
' and keeps the results in an in-memory cache owned by each API instance. Each Get call first
' drops expired cache entries. It then reuses the entry with matching parameters and the latest
' expiry. Only on a miss does it open a connection, run the procedure, trim the result to the
' configured row limit and add the new entry to the cache. CacheItem holds the parameters that act
' as the cache key, builds the SQL parameters from them and carries the data and the Success state
' of the call.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetPreCheckInItem_ByAssetSerialNo


  Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public RETURNREASONID As String = "RETURNREASONID"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
    Public HASUNUSEDPRECHECKINITEM As String = "HASUNUSEDPRECHECKINITEM"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public WORKREQATCHECKINYNANSWERISYES As String = "WORKREQATCHECKINYNANSWERISYES"
  End Module

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetPreCheckInItem_ByAssetSerialNo"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' True only when exactly one cached entry has the given ID, so both no match and duplicate IDs
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' A cache hit returns the cached object itself, so callers share its table. A failed query
    ''' returns the new item without caching it, with Success as set by Finalise.
    ''' </summary>
    Public Function [Get](Optional AssetSerialNo As String = Nothing, Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
      ' Give all create and return
      Dim item As New CacheItem(AssetSerialNo, ConsignmentClientID) With {
    .ProcName = "usp_GetAssetPreCheckInItem_ByAssetSerialNo",
    .RootName = "AssetPreCheckInItem_ByAssetSerialNo",
    .RootDisplayName = "AssetPreCheckInItem_ByAssetSerialNo"
    }
      Dim CallingUser As String = Nothing


      ' timestamp last activity
      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' Do cache checking
        '1) Remove expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        '2) Check for existing item in cache
        For Each cachedItem As CacheItem In (From x As CacheItem In CacheItemList Order By x.ExpiryDateTime Descending)
          If cachedItem.IsMaxRows Then
            ' MAX ROWS in the cache match only on params
            If ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) AndAlso ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
              item = cachedItem
              Exit For
            End If
          Else
            ' Non-max row match on params and MAX ROWS not applicable
            If (cachedItem.AssetSerialNo = AssetSerialNo AndAlso ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID)) Then
              item = cachedItem
              Exit For
            End If
          End If
        Next

        ' 3) Have we got a cached item?
        If item.MasterData Is Nothing Then
          'No Cached Item, so execute stored proc and create CacheItem

          ' set up in case of sql exception, and get timestamp
          item.CacheItemID = Date.Now.Ticks

          ' Execute stored proc
          item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(21992)
          ' Timeout, cache lifetime and row limit all come from the data layer under the same key
          ' for this procedure.
          item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(21992)
          item.MaxRows = APSV.DataLayer.GetMaxRows(21992)
          Dim conn As New Framework.Connection
          Dim SQLComm As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim MasterDataTable As New DataTable
          ' Start tick count, handed to Finalise on every path, whether the query succeeds or
          ' fails.
          Dim sw As Long = Date.Now.Ticks
          ' This is a separate list from the one added to the command below, because each read of
          ' SQLParameters builds new SqlParameter objects.
          item.Parameters = item.SQLParameters
          Try
            ' Open DB connetion
            APSV.ShowDALHourGlass?.Invoke
            ' A failed open is turned into an exception so that it reaches the general Catch, and
            ' Finalise receives the connection error text.
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            ' Create command
            SQLComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

            ' Add parameter values
            SQLComm.Parameters.AddRange(item.SQLParameters.ToArray())
            adapter.SelectCommand = SQLComm

            ' Execute sproc
            MasterDataTable.BeginLoadData()
            adapter.Fill(MasterDataTable)
            MasterDataTable.EndLoadData()
            ' Has the result set got more than max rows
            Dim ResultSetCount = MasterDataTable.Rows.Count
            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the first
            ' 500 rows are cached and returned.
            If ResultSetCount > item.MaxRows Then
              item.IsMaxRows = True
              MasterDataTable = MasterDataTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable()
            End If

            ' Set data into fresh cache item
            item.MasterData = MasterDataTable

            ' Add to cache 
            CacheItemList.Add(item)
            item.Finalise(CallingUser, sw, Nothing, Nothing, Nothing, False)
          Catch sex As SqlException
            item.Finalise(CallingUser, sw, Nothing, Nothing, sex, False)
          Catch ex As Exception
            item.Finalise(CallingUser, sw, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' If not success then return
          If Not item.Success Then Return item
        End If

        ' Fire @HandleDALIsMaxRows() if required
        If item.IsMaxRows Then
          ' Fires for cached max-rows hits as well as for freshly queried ones.
          APSV.HandleDALIsMaxRows?.Invoke(item)
        End If

        ' Return cache as probably filtered by what was asked for
        Return item
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class
  Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property AssetSerialNo As String
    Public Property ConsignmentClientID As Integer?

    ''' <summary>
    ''' New SqlParameter objects are built on every read. A SqlParameter can belong to only one
    ''' parameter collection, so a shared list could not be attached to more than one command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter) From {
          CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
          CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
        }
        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub
    ''' <summary>
    ''' These two values are the cache key that Get compares against.
    ''' </summary>
    Public Sub New(AssetSerialNo As String, ConsignmentClientID As Integer?)
      MyBase.New
      Me.AssetSerialNo = AssetSerialNo
      Me.ConsignmentClientID = ConsignmentClientID
    End Sub

  End Class

End Namespace
