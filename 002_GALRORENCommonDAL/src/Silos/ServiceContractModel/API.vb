' Gives cached reads plus save and delete calls for service contract model rows, all through
' stored procedures. Get first drops expired entries from the shared CacheItemList. It then looks
' for a cached entry for the same contract ID, and only on a miss runs the read procedure, trims
' the rows to the configured limit and adds the result to the list. Save and Delete run their
' procedures on a new connection and report the outcome in a ProcResult. In their Finally blocks
' they call CacheExpiry to clear this silo's cache and related caches. Every call updates
' APSV.LastActivityDateTime and invokes the hide-hourglass callback on exit.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContractModel

  Public Class API
    ''' <summary>
    ''' Connection details used by every database call, set once in the constructor.
    ''' </summary>
    Dim ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cache for this class: Get prunes it and adds to it, CacheExpiry clears it. A
    ''' BlockingCollection allows concurrent take and add.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Silos.ServiceContractModel.CacheItem)
    Friend Property CacheName As String = "ServiceContractModel"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached entry carries this ID, so zero or several matches give
        ' False.
        Return (From c As DAL.Silos.ServiceContractModel.CacheItem In CacheItemList Where c.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal ServiceContractID As Integer? = Nothing) As DAL.Silos.ServiceContractModel.CacheItem

      ' Starts as an unloaded entry for the requested ID and is replaced when a cached entry
      ' matches.
      Dim cacheEntry As New DAL.Silos.ServiceContractModel.CacheItem(ServiceContractID)

      cacheEntry.ProcName = "usp_GetServiceContractModel"
      cacheEntry.RootName = "ServiceContractModel"
      cacheEntry.RootDisplayName = "ServiceContractModel"

      Dim err As String = vbNullString

      APSV.LastActivityDateTime = Date.Now

      Try
        Dim itemToRemove As CacheItem
        ' Count is read once, and the default BlockingCollection store is a FIFO queue, so each
        ' entry is taken once and live ones go back at the end. Example: entries A (expired), B
        ' and C leave B and C in that order.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToRemove)
        Next

        'try to retrieve from cache
        For Each item In (From cached As DAL.Silos.ServiceContractModel.CacheItem In CacheItemList Order By cached.ExpiryDateTime Descending)
          ' Entries are scanned latest expiry first, so the newest load wins. Both branches take
          ' the first entry that GeneralHelpers.ExactMatch accepts for the requested ID, whether
          ' or not that entry was trimmed.
          If item.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
              Continue For
            End If
            cacheEntry = item
            Exit For
          Else
            If GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
              cacheEntry = item
              Exit For
            End If
          End If
        Next
        'if exists in cache - return cacheditem

        If cacheEntry.MasterData Is Nothing Then

          ' No MasterData means nothing usable was found. The entry gets a tick-based ID and the
          ' per-procedure timeout, expiry and row limit before it is loaded.
          cacheEntry.CacheItemID = Date.Now.Ticks
          cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractModel)
          cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractModel)
          cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractModel)

          'else - attempt to load from db
          Dim conn As New Framework.Connection
          Dim sqlComm As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable

          Dim timeStarted As Long = Date.Now.Ticks

          ' Records the parameters on the entry; the command below adds its own fresh list, since
          ' SQLParameters builds a new one on each read.
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception so the catch blocks report it through Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New System.Exception(conn.ConnectionError)
            End If

            sqlComm = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}
            sqlComm.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())

            da.SelectCommand = sqlComm

            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill loads
            ' the rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' Example: MaxRows 500 with 620 rows returned sets IsMaxRows and keeps the first 500,
            ' while exactly 500 rows is not flagged.
            If dt.Rows.Count > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheEntry.MaxRows).CopyToDataTable
            End If

            cacheEntry.MasterData = dt

            ' Reached only after Fill returns; an exception skips it, so a failed load is not
            ' added to the cache.
            CacheItemList.Add(cacheEntry)

            cacheEntry.Finalise(err, timeStarted)

          Catch sqlex As SqlException

            cacheEntry.Finalise(err, timeStarted, sqlException:=sqlex)

          Catch ex As Exception

            cacheEntry.Finalise(err, timeStarted, exception:=ex)

          Finally

            conn?.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed load is returned at once, skipping the max-rows callback.
          If Not cacheEntry.Success Then
            Return cacheEntry
          End If
        End If

        ' Runs for fresh loads and cached entries alike, so a trimmed result notifies the caller
        ' on every read.
        If cacheEntry.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If

        Return cacheEntry

      Finally
        ' Runs on every exit path, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Errors are not thrown to the caller; they are passed to Finalise and returned inside the
    ''' ProcResult.
    ''' </summary>
    Public Function Save(ByVal AssetModelID As Integer?, ByVal ServiceContractID As Integer?, ByVal ServiceContractModelID As Integer?) As ProcResult
      Dim params As New List(Of SqlParameter)
      Dim err As String = vbNullString
      Dim sqlComm As SqlCommand

      APSV.LastActivityDateTime = Date.Now
      Try
        params.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
        params.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
        ' InputOutput so the procedure can send back the saved row's ID, which is read below.
        params.Add(ParameterHelper.CreateParameter("ServiceContractModelID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractModelID))


        Dim p As New Framework.ProcResult With {.ProcName = "usp_SaveServiceContractModel", .RootName = "ServiceContractModel", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Framework.Connection
        Dim timeStarted As Long = Date.Now.Ticks
        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)
          sqlComm = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceContractModel), .CommandText = p.ProcName}
          sqlComm.Parameters.AddRange(params.ToArray())
          sqlComm.ExecuteNonQuery()

          ' The lookup uses the '@'-prefixed name, so it relies on ParameterHelper naming the
          ' parameter that way. A null ID counts as a failure and goes through the general catch.
          If sqlComm.Parameters("@ServiceContractModelID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ServiceContractModelID")
          End If
          p.ReturnValue = sqlComm.Parameters("@ServiceContractModelID").Value

          ' Only outside the web context is the value 20019 passed to DBWebCacheExpiry.Save.
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(20019)
          End If

          p.Finalise(err, timeStarted)

        Catch sqlex As SqlException

          p.Finalise(err, timeStarted, SqlException:=sqlex)

        Catch ex As Exception
          p.Finalise(err, timeStarted, exception:=ex)
        Finally

          ' Runs even when the save failed, so related caches are cleared on every call.
          CacheExpiry.ExpireSaveRelatedCache()

          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return p
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function


    ''' <summary>
    ''' Same flow as Save, but the ID is input only and no ReturnValue is set.
    ''' </summary>
    Public Function Delete(ByVal ServiceContractModelID As Integer?) As Framework.ProcResult
      Dim params As New List(Of SqlParameter)
      Dim err As String = vbNullString

      APSV.LastActivityDateTime = Date.Now
      Try
        params.Add(ParameterHelper.CreateParameter("ServiceContractModelID", SqlDbType.Int, ParameterDirection.Input, ServiceContractModelID))
        Dim p As New Framework.ProcResult With {.ProcName = "usp_DeleteServiceContractModel", .RootName = "ServiceContractModel", .Parameters = params, .ProcType = Constants.Enums.ProcType.DELETE}

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Framework.Connection
        Dim timeStarted As Long = Date.Now.Ticks
        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)
          Dim sqlComm As New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteServiceContractModel), .CommandText = p.ProcName}
          sqlComm.Parameters.AddRange(params.ToArray())
          sqlComm.ExecuteNonQuery()

          If Not APSV.IsWeb Then
            ' Only outside the web context is the value 20011 passed to DBWebCacheExpiry.Save.
            APSV.DataLayer.DBWebCacheExpiry.Save(20011)
          End If

          p.Finalise(err, timeStarted)

        Catch sqlex As SqlException

          p.Finalise(err, timeStarted, SqlException:=sqlex)

        Catch ex As Exception
          p.Finalise(err, timeStarted, exception:=ex)
        Finally

          ' Clears the related caches whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()

          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return p
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  ''' <summary>
  ''' Both subs clear the same thirteen cache lists, this class's own among them, so the next read
  ''' of any of them goes back to the database.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()

      APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
      APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

      APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
      APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
    End Sub

  End Class


End Namespace
