' Serves client asset model data through an in-memory cache of stored procedure results, and wraps
' the matching save and delete procedures. Get first drops expired entries, then looks for a
' cached item whose ClientID matches. Only on a miss does it open a connection, run the read
' procedure, cap the rows and add the new item to CacheItemList. Save and Delete run their
' procedures directly and then clear CacheItemList and several related caches through CacheExpiry,
' whether they succeed or fail, so the next Get goes back to the database. Every public call
' stamps the last activity time and hides the hourglass on exit.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAssetModel

  Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every call on this instance: Get drains and refills it, and CacheExpiry empties it
    ''' from outside.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientAssetModel"

    ''' <summary>
    ''' True only when exactly one cached item carries the given CacheItemID, so no match and a
    ''' duplicate ID both give False; IDs are the tick count stamped when Get fills an item.
    ''' </summary>
    Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose MasterData holds the rows; when opening or filling fails, the item
    ''' comes back with the error recorded by Finalise and is returned before it is added to the
    ''' cache.
    ''' </summary>
    Public Function [Get](
                ByVal Optional ClientID As Integer? = Nothing) As CacheItem
      ' Starts as the candidate to fetch on a miss and is replaced if a cached item matches; the
      ' check below treats a MasterData of Nothing as a miss.
      Dim cacheItem As New CacheItem(ClientID)
      cacheItem.ProcName = "usp_GetClientAssetModel"
      cacheItem.RootName = "ClientAssetModel"
      cacheItem.RootDisplayName = "ClientAssetModel"

      Dim errorMessage As String = Nothing

      APSV.LastActivityDateTime = Date.Now
      Try

        Dim keptItems As New List(Of CacheItem)
        Dim takenItem As CacheItem = Nothing
        ' Drains the whole collection and re-adds only items whose expiry is still ahead, because
        ' BlockingCollection cannot remove a chosen item; at 10:00 an item expiring at 10:05 is
        ' kept and one that expired at 09:59 is dropped.
        Do While CacheItemList.TryTake(takenItem)
          If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
        Loop
        For Each keptItem In keptItems
          CacheItemList.Add(keptItem)
        Next

        ' Scans from the latest expiry first, so when several items share a ClientID the most
        ' recently stored one wins; items flagged IsMaxRows are reused only on an exact ClientID
        ' match, the same test the others get.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
              Continue For
            Else
              cacheItem = cachedItem
              Exit For
            End If
          End If

          If GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
            cacheItem = cachedItem
            Exit For
          End If
        Next

        ' Cache miss: the timeout, expiry and row cap for the read procedure come from the data
        ' layer, and the current tick count becomes the item's ID.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientAssetModel)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientAssetModel)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientAssetModel)

          Dim oConnection As New Connection
          Dim cmd As SqlCommand
          Dim Adapter As New SqlDataAdapter
          Dim DataTable As New DataTable
          Dim started As Long = Date.Now.Ticks
          ' SQLParameters builds new parameter objects on each read, so the set stored here and
          ' the set given to the command below are separate objects; a SqlParameter may belong to
          ' only one command's collection.
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            ' Shown only on a miss, while the outer Finally hides it on every exit, hit or miss.
            APSV.ShowDALHourGlass?.Invoke()
            If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(oConnection.ConnectionError)
            End If
            cmd = New SqlCommand With {
              .Connection = oConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            Adapter.SelectCommand = cmd
            DataTable.BeginLoadData()
            Adapter.Fill(DataTable)
            DataTable.EndLoadData()
            ' Rows beyond MaxRows are cut and the item is flagged, so MaxRows 500 with 650 rows
            ' returned keeps the first 500; with MaxRows 0 and any rows, Take gives an empty
            ' sequence, CopyToDataTable throws, and the general Catch handles it.
            If DataTable.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              DataTable = DataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If
            cacheItem.MasterData = DataTable
            ' Reached only after the data has loaded, so only filled items enter the cache.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(errorMessage, started)
          Catch ex As SqlException
            cacheItem.Finalise(errorMessage, started, Nothing, Nothing, ex)
          Catch ex As Exception
            cacheItem.Finalise(errorMessage, started, Nothing, ex)
          Finally
            If oConnection IsNot Nothing Then
              oConnection.CloseConn()
            End If
            oConnection.Dispose()
            Adapter.Dispose()
          End Try
          ' A failed fetch returns at once and skips the max-rows handler.
          If Not cacheItem.Success Then
            Return cacheItem
          End If
        End If

        ' Also runs on cache hits, because IsMaxRows stays set on the stored item.
        If cacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Runs the save procedure with the four values; ClientAssetModelID is sent in and read back,
    ''' and the returned ID becomes ReturnValue.
    ''' </summary>
    Public Function [Save](
                            ByVal AssetModelID As Integer?,
                            ByVal ClientAssetModelID As Integer?,
                            ByVal ClientID As Integer?,
                            ByVal MaxAssetPerStockLayer As Integer?) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim errorMessage As String = Nothing

      APSV.LastActivityDateTime = Date.Now
      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientAssetModelID", SqlDbType.Int, ParameterDirection.InputOutput, ClientAssetModelID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("MaxAssetPerStockLayer", SqlDbType.Int, ParameterDirection.Input, MaxAssetPerStockLayer))

        Dim result = New ProcResult With {
            .ProcName = "usp_SaveClientAssetModel",
            .RootName = "ClientAssetModel",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.SAVE
        }

        APSV.ShowDALHourGlass?.Invoke()
        Dim oConnection As New Connection
        Dim cmd As SqlCommand
        Dim started As Long = Date.Now.Ticks

        Try
          If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)
          cmd = New SqlCommand With {
              .Connection = oConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientAssetModel),
              .CommandText = result.ProcName
          }
          cmd.Parameters.AddRange(Parameters.ToArray)
          cmd.ExecuteNonQuery()
          ' A NULL output ID is turned into an exception caught by the general Catch, so
          ' ReturnValue is never set from DBNull.
          If cmd.Parameters("@ClientAssetModelID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientAssetModelID")
          result.ReturnValue = cmd.Parameters("@ClientAssetModelID").Value
          ' Outside web mode, records a web cache expiry under a fixed numeric key for this
          ' procedure.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17842)
          result.Finalise(errorMessage, started)
        Catch ex As SqlException
          result.Finalise(errorMessage, started, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(errorMessage, started, Nothing, ex)
        Finally
          ' Clears this and the related caches even when the save failed, since this Finally runs
          ' on every path.
          CacheExpiry.ExpireSaveRelatedCache()
          If oConnection IsNot Nothing Then
            oConnection.CloseConn()
          End If
          oConnection.Dispose()
        End Try

        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs the delete procedure for ClientAssetModelID and returns a ProcResult finalised the same
    ''' way as Save, with the same web expiry and cache clearing.
    ''' </summary>
    Public Function [Delete](
                               ClientAssetModelID As Integer?,
                               Optional ClientID As Integer? = Nothing) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim errorMessage As String = Nothing

      APSV.LastActivityDateTime = Date.Now
      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientAssetModelID", SqlDbType.Int, ParameterDirection.Input, ClientAssetModelID))

        Dim result = New ProcResult With {
            .ProcName = "usp_DeleteClientAssetModel",
            .RootName = "ClientAssetModel",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.DELETE
        }

        APSV.ShowDALHourGlass?.Invoke()
        Dim oConnection As New Connection
        Dim cmd As SqlCommand
        Dim started As Long = Date.Now.Ticks

        Try
          If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)
          cmd = New SqlCommand With {
              .Connection = oConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientAssetModel),
              .CommandText = result.ProcName
          }
          cmd.Parameters.AddRange(Parameters.ToArray)
          cmd.ExecuteNonQuery()
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17840)
          result.Finalise(errorMessage, started)
        Catch ex As SqlException
          result.Finalise(errorMessage, started, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(errorMessage, started, Nothing, ex)
        Finally
          CacheExpiry.ExpireDeleteRelatedCache()
          If oConnection IsNot Nothing Then
            oConnection.CloseConn()
          End If
          oConnection.Dispose()
        End Try

        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
