Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUser_IsTwoFactorAuthenticatorEmailPending

''' <summary>
''' Serves pending two-factor setup email rows; with no arguments, all callers share one cached
''' result.
''' </summary>
Public Class API
  
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  
  ''' <summary>
  ''' Instance property, so separate API objects never share cached items.
  ''' </summary>
  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DBUser_IsTwoFactorAuthenticatorEmailPending"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; two items with the same ID report False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From x In CacheItemList
              Where x.CacheItemID = id
              Select x).Count = 1
    End Get
  End Property
    
  ''' <summary>
  ''' Takes no arguments, so any unexpired cached item is a hit.
  ''' </summary>
  Public Function [Get]() As CacheItem
    '------------------------------------------------------------------------------------------------------------
    'PURPOSE: Interface for getting data via the standard caching and datacall mechanism.
    '------------------------------------------------------------------------------------------------------------

      'Try to find a valid cached dataset:
      Dim cacheItem As New CacheItem
      ' These names only apply to a fresh item; a cache hit replaces cacheItem with the stored
      ' one.
      cacheItem.ProcName = "usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending"
      cacheItem.RootName = "DBUser_IsTwoFactorAuthenticatorEmailPending"
      cacheItem.RootDisplayName = "DBUser_IsTwoFactorAuthenticatorEmailPending"

    Dim errMessage As String = Nothing
  
    ' Recorded on every call, before any cache lookup, so cache hits also count as activity.
    APSV.LastActivityDateTime = DateTime.Now
  
      Try

      'Housekeeping - Get rid of old dataset in the list
      '(Which also helps keep the looping efficient further down)
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'Loop thru newest to oldest to find the newest item first (if exists)
      For Each item In (From x In CacheItemList
                        Order By x.ExpiryDateTime Descending)

        ' The first item in this order is the one expiring last, and it is used without any key
        ' check.
        cacheItem = item
        Exit For
      Next

      'If no cached data then do a datacall
      If cacheItem.MasterData Is Nothing Then

        ' Date.Now.Ticks counts 100-nanosecond intervals, so items created later get larger IDs.
        cacheItem.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry and row limit are read on every datacall, so a settings change applies
        ' from the next cache miss.
        cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending)
        cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending)
        cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending)
        
        Dim connection As New Framework.Connection
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand
        Dim adapter As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim dataCallStartTime As Long = Date.Now.Ticks

        'Ensure the parameters are cached so that they can be added later to the cacheItem
        cacheItem.Parameters = cacheItem.SQLParameters

        Try
          ' Shown inside the inner Try but hidden in the outer Finally, so every path ends hidden,
          ' cache hits included.
          APSV.ShowDALHourGlass?.Invoke()

          ' OpenConn signals failure by returning False; throwing sends it through the general
          ' catch into Finalise.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If
          cmd = New Microsoft.Data.SqlClient.SqlCommand With {
            .Connection = connection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = cacheItem.QueryTimeout,
            .CommandText = cacheItem.ProcName
          }
          cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
          adapter.SelectCommand = cmd
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          '*************************************************************************
          'MAXROWS:
          'Need to strip the rows after datacall as per ralnoro 5.2 because the stored procs
          'have returned everything without a maxrows clause to populate down the corret views.
          'Goal: no logic changes to the usp but allowing maxrows func only for client side.
          Dim rowCount = dt.Rows.Count
          ' Example: MaxRows 100 with 130 rows returned sets IsMaxRows and keeps the first 100 in
          ' procedure order.
          If rowCount > cacheItem.MaxRows Then
            'NB: No need to do CoreHelpers.CreateRalnoRoMsg because
            'its done in the report/view that contains the stored procs (not in the DAL).

            'Just to flag the react/report/views to decide what to do about the ismaxrows flag
            'Users for example get a msgbox that the user has been warned
            'but json has it on the react side via a dialog.
            cacheItem.IsMaxRows = True
            dt = (From row In dt.AsEnumerable Take cacheItem.MaxRows).CopyToDataTable()
          End If

          ' Set only after trimming; a non-Nothing MasterData is what marks an item as a cache
          ' hit.
          cacheItem.MasterData = dt

          'Cache Management
          CacheItemList.Add(cacheItem)
          cacheItem.Finalise(errMessage, dataCallStartTime, Nothing, Nothing, Nothing, False)

        Catch ex As Microsoft.Data.SqlClient.SqlException
          ' Must stay above the general catch, which would otherwise take it.
          cacheItem.Finalise(errMessage, dataCallStartTime, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cacheItem.Finalise(errMessage, dataCallStartTime, Nothing, ex, Nothing, False)
        Finally
          If Not connection Is Nothing Then connection.CloseConn()
          connection.Dispose()
          adapter.Dispose()
        End Try

        'Dont allow code to proceed if there was an error when datacalling
        If Not cacheItem.Success Then
          ' A failure before CacheItemList.Add leaves nothing cached, so the next call queries
          ' again.
          Return cacheItem
        End If

      End If

      ' IsMaxRows stays on the cached item, so this handler runs again on every cache hit of a
      ' trimmed result.
      If cacheItem.IsMaxRows Then
        GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
      End If
      
      Return cacheItem

  Finally
    APSV.HideDALHourGlass?.Invoke()
  End Try

  End Function

End Class
End Namespace
