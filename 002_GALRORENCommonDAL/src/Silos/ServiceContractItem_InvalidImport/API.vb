' Reads the invalid service contract item import rows for an optional service contract and keeps
' the results in an in-memory cache list. Get first drops expired entries from CacheItemList and
' then reuses the matching entry with the latest expiry. Only when nothing matches does it call
' usp_GetServiceContractItem_InvalidImport, cap the rows at MaxRows and store the new entry.
' Failures are recorded on the returned CacheItem rather than thrown, and failed reads are never
' cached. CacheExists lets callers test for an entry by its CacheItemID.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Linq
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItem_InvalidImport
Partial Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ServiceContractItem_InvalidImport"
  ''' <summary>
  ''' Gets the corresponding CacheItemID, giving a value indicating whether (True) or not (False) a cache exists for the cacheid.
  ''' </summary>
  ''' <value>Boolean value indicating whether (True) or not (False) a cache exists for the cacheid.</value>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Exactly one match is required, so duplicated IDs report False.
      CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ServiceContractID As Integer? = Nothing) As CacheItem
    ' The new item starts with no MasterData; that empty state is how a cache miss is detected
    ' further down.
    Dim resultItem As New CacheItem(ServiceContractID)
    With resultItem
      .ProcName = "usp_GetServiceContractItem_InvalidImport"
      .RootName = "ServiceContractItem_InvalidImport"
      .RootDisplayName = "ServiceContractItem_InvalidImport"
    End With

    Dim fullProcName As String = Nothing

    'A a relative indication of when the last API DataLayer activity took place. 
    'This does not check the activity of GALROREN.Common.DAL.RS_User_SalesOrder... APIs!
    Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

    Try
      'Expiry Check..

      'Cached Item Expiry check
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' This loops over Count as it stood at the start. Each item is taken out and put back only
        ' if its expiry is still in the future. For example, with three entries of which one has
        ' expired, two remain after the loop.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
      Next

      ' Sorting by expiry, latest first, means that when several entries match, the one added most
      ' recently with the longest life is reused.
      For Each cache As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cache.IsMaxRows Then
          ' An entry is reused only on an exact ServiceContractID match, whether or not its data
          ' was truncated at MaxRows.
          If GeneralHelpers.ExactMatch(cache.ServiceContractID, ServiceContractID) Then
            resultItem = cache
            Exit For
          Else
            Continue For
          End If
        Else
          If GeneralHelpers.ExactMatch(cache.ServiceContractID, ServiceContractID) Then
            resultItem = cache
            Exit For
          End If
        End If
      Next

      ' Cached entries always have MasterData, because it is set before Add, so Nothing here means
      ' no entry matched.
      If resultItem.MasterData Is Nothing Then
        'Cache not found - so first time, so get the data...
        resultItem.CacheItemID = DateTime.Now.Ticks
        resultItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractItem_InvalidImport)
        resultItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractItem_InvalidImport)
        ' Timeout, expiry minutes and the row cap are read per procedure from DataLayer settings
        ' on every miss.
        resultItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractItem_InvalidImport)

        Dim oConn As New Connection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim ProcStartTicks As Long = DateTime.Now.Ticks

        resultItem.Parameters = resultItem.SQLParameters

        Try
          ' Shown only when a fetch happens; the outer Finally hides it on every path, cache hits
          ' included.
          Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
          'Open Database
          If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

          cmd = New SqlCommand With {
                                  .Connection = oConn.Conn,
                                  .CommandType = CommandType.StoredProcedure,
                                  .CommandTimeout = resultItem.QueryTimeout,
                                  .CommandText = resultItem.ProcName
                                  }
          cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

          da.SelectCommand = cmd
          ' Loading inside BeginLoadData and EndLoadData suspends notifications and constraint
          ' checks while Fill adds the rows.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' When MaxRows is 500 and 620 rows come back, IsMaxRows becomes True and only the first
          ' 500 rows are kept.
          If dt.Rows.Count > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
          End If

          resultItem.MasterData = dt
          'Add to cache...
          CacheItemList.Add(resultItem)
          resultItem.Finalise(fullProcName, ProcStartTicks)
        Catch sqlError As SqlException
          resultItem.Finalise(fullProcName, ProcStartTicks, , , sqlError)
        Catch ex As Exception
          resultItem.Finalise(fullProcName, ProcStartTicks, , ex)
        Finally
          If oConn IsNot Nothing Then oConn.CloseConn()
          oConn.Dispose()
          da.Dispose()
        End Try
        ' A failed fetch returns at once and skips the IsMaxRows handler.
        If resultItem.Success = False Then Return resultItem
      End If

      ' The handler fires for cached hits as well as fresh fetches, so every truncated result is
      ' reported to the caller.
      If resultItem.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(resultItem)
      Return resultItem
    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function



		' Cache Store







End Class
End Namespace
