' Reads, saves and deletes service item rows through stored procedures, and keeps read results in
' an in-memory list held by each instance. Get first drops expired entries, then looks for a
' cached result with the same ServiceItemID. Only on a miss does it open a connection, fill a
' DataTable, cut it to the row cap and store it. Save and Delete run their procedures without
' reading a result set, then call CacheExpiry in their Finally blocks to clear related caches.
' Every public call stamps APSV.LastActivityDateTime and hides the hourglass on exit.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceItem
''' <summary>
''' Credentials are fixed at construction and reused for every connection this instance opens.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Entries are added only by Get, after Fill has returned, and are removed by the expiry pass in
  ''' Get.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ServiceItem"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one entry carries this CacheItemID, so no match and more than one
      ' match both give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#Region "Save Cache Classes"
#End Region

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region "Get Procedure"
  ''' <summary>
  ''' Failures are not thrown to the caller: the catch blocks hand the exception to Finalise, and
  ''' the caller reads the outcome from the returned item.
  ''' </summary>
  Public Function [Get](Optional ServiceItemID As Integer? = Nothing) As CacheItem
    ' Starts with no MasterData, and that null MasterData is what marks a cache miss below when no
    ' cached entry replaces this item.
    Dim CacheItem As New CacheItem(ServiceItemID) With {
      .ProcName = "usp_GetServiceItem",
      .RootName = "ServiceItem",
      .RootDisplayName = "ServiceItem"
    }
    Dim errorMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now
    ' The outer Try makes HideDALHourGlass run on every exit, including the early return after a
    ' failed fetch.
    Try

#Region "Get From Cache Class"
#End Region

#Region "Get From Cache"

      'remove expired items
      For i As Integer = 1 To CacheItemList.Count
        ' Count is read once when the loop starts, so each entry is taken once. The default
        ' backing queue is first-in first-out, so items that are put back go behind the unchecked
        ' ones. If TryTake finds nothing, AndAlso stops before ExpiryDateTime is read.
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
      Next

      'retrieve item from cache
      For Each cachedItem In CacheItemList _
                        .OrderByDescending(Function(item) item.ExpiryDateTime)
        ' Entries are walked latest expiry first, so the freshest match wins. Both branches accept
        ' only an exact ServiceItemID match, so a row-capped entry is still reused when its ID
        ' matches.
        If cachedItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(cachedItem.ServiceItemID, ServiceItemID) Then
            Continue For
          End If
          CacheItem = cachedItem
          Exit For
        Else
          If GeneralHelpers.ExactMatch(cachedItem.ServiceItemID, ServiceItemID) Then
            CacheItem = cachedItem
            Exit For
          End If
        End If
      Next

#End Region
      '
      'If we did not find the item then run this sproc
      '
      If CacheItem.MasterData Is Nothing Then
        ' The tick count becomes the entry's cache ID, which CacheExists looks up.
        CacheItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, expiry minutes and row cap are read from data layer settings for this procedure
        ' on each miss.
        CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetServiceItem)
        CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetServiceItem)
        CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetServiceItem)

        With New Connection
          Dim cmd As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim tbl As New DataTable
          Dim startTick As Long = DateTime.Now.Ticks

          ' SQLParameters builds a new list on every read, so the list stored here and the one
          ' added to the command below hold separate SqlParameter objects.
          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            ' The hourglass is shown only when a database trip is needed.
            APSV.ShowDALHourGlass?.Invoke()

            'Open db connection
            If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' A failed open becomes an exception so that it reaches the catch blocks and is
              ' reported through Finalise.
              Throw New System.Exception(.ConnectionError)
            End If

            'define sql command object
            cmd = New SqlCommand
            cmd.Connection = .Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = CacheItem.QueryTimeout
            cmd.CommandText = CacheItem.ProcName

            'add sql parameters to sql command object
            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

            'finish setting the data adapter object
            adp.SelectCommand = cmd

            'load returned values into data table
            tbl.BeginLoadData()
            ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraint
            ' checks while Fill adds rows.
            adp.Fill(tbl)
            tbl.EndLoadData()

            'trap for maxrows in procResult
            If tbl.Rows.Count > CacheItem.MaxRows Then
              ' Example: MaxRows 500 and 620 rows returned gives IsMaxRows True and keeps the
              ' first 500 rows. If MaxRows is Nothing, the nullable comparison is not True, so
              ' nothing is cut.
              CacheItem.IsMaxRows = True
              tbl = tbl.AsEnumerable _
                 .Take(CacheItem.MaxRows.Value) _
                 .CopyToDataTable
            End If

            ' Setting MasterData before the Add means a later cache hit finds filled data.
            CacheItem.MasterData = tbl

            'add the cache item
            CacheItemList.Add(CacheItem)

            ' When the call succeeds, Finalise receives no error, only the start tick.
            CacheItem.Finalise(errorMessage, startTick)
          Catch sEx As SqlException
            ' SqlException is caught before Exception; the other way round, SQL errors would fall
            ' into the general branch.
            CacheItem.Finalise(errorMessage, startTick, Nothing, Nothing, sEx)
          Catch ex As Exception
            CacheItem.Finalise(errorMessage, startTick, Nothing, ex, Nothing)
          Finally
            'close db connection
            .CloseConn()
            ' The connection is closed and disposed whether or not the fill worked.
            .Dispose()

            adp.Dispose()

          End Try

        End With
        ' A failed fetch returns here, and the max-rows handler is skipped.
        If Not CacheItem.Success Then
          Return CacheItem
        End If
      End If
      ' This also runs on cache hits, because IsMaxRows stays set on the cached entry.
      If CacheItem.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
      End If

      Return CacheItem
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

#Region "Save Procedure"
  ''' <summary>
  ''' Runs usp_SaveServiceItem with every field. ServiceItemID goes in and comes back out, and the
  ''' returned value is placed in ReturnValue. Errors are passed to Finalise, not thrown.
  ''' </summary>
  Public Function Save(
           ServiceContractID As Integer? _
         , ServiceItemID As Integer? _
         , ServiceItemName As String _
         , ServiceItemTypeID As Integer? _
         , HasSoftwareCode As Boolean _
         , IsAutoDestructionApprovedOnCriticalFail As Boolean _
         , IsTestResultDiff As Boolean _
         , MaxTestResultDiff As Decimal? _
         , MinTestResultDiff As Decimal? _
         , IsActive As Boolean _
         , InvoiceLineTypeID As Integer?
       ) As ProcResult
    Dim parms As New List(Of SqlParameter)
    Dim errorMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now
    Try

      parms.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
      ' InputOutput lets the procedure write the saved ID back into this parameter after
      ' execution.
      parms.Add(ParameterHelper.CreateParameter("ServiceItemID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceItemID))
      parms.Add(ParameterHelper.CreateParameter("ServiceItemName", SqlDbType.VarChar, ParameterDirection.Input, ServiceItemName))
      parms.Add(ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceItemTypeID))
      parms.Add(ParameterHelper.CreateParameter("HasSoftwareCode", SqlDbType.Bit, ParameterDirection.Input, HasSoftwareCode))
      parms.Add(ParameterHelper.CreateParameter("IsAutoDestructionApprovedOnCriticalFail", SqlDbType.Bit, ParameterDirection.Input, IsAutoDestructionApprovedOnCriticalFail))
      parms.Add(ParameterHelper.CreateParameter("IsTestResultDiff", SqlDbType.Bit, ParameterDirection.Input, IsTestResultDiff))
      parms.Add(ParameterHelper.CreateParameter("MaxTestResultDiff", SqlDbType.Decimal, ParameterDirection.Input, MaxTestResultDiff))
      parms.Add(ParameterHelper.CreateParameter("MinTestResultDiff", SqlDbType.Decimal, ParameterDirection.Input, MinTestResultDiff))
      parms.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      parms.Add(ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID))

      Dim procResult As New ProcResult With {
        .ProcName = "usp_SaveServiceItem",
        .RootName = "ServiceItem",
        .Parameters = parms,
        .ProcType = Enums.ProcType.SAVE
      }

      ' Shown before the connection opens; the outer Finally hides it.
      APSV.ShowDALHourGlass?.Invoke()
      With New Connection
        ' Open db connection
        Dim cmd As SqlCommand
        Dim startTick As Long = DateTime.Now.Ticks
        Try
          If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New System.Exception(.ConnectionError)
          End If
          'define sql command object
          cmd = New SqlCommand
          cmd.Connection = .Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up on every call, not stored.
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveServiceItem)
          cmd.CommandText = procResult.ProcName
          'add sql parameters to sql command object
          cmd.Parameters.AddRange(parms.ToArray)

          'execute sql command. Output and Return parameters will be populated afterwards
          cmd.ExecuteNonQuery()

          ' A DBNull output is turned into an exception, so it is reported through the general
          ' catch as a failed save.
          If cmd.Parameters("@ServiceItemID").Value Is DBNull.Value Then
            Throw New System.Exception("No value was returned for ServiceItemID")
          Else
            procResult.ReturnValue = CType(cmd.Parameters("@ServiceItemID").Value, Integer?)
          End If

          ' Outside web mode, a fixed code is passed to DBWebCacheExpiry.Save.
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16188)
          End If

          procResult.Finalise(errorMessage, startTick)
        Catch sEx As SqlException
          procResult.Finalise(errorMessage, startTick, Nothing, Nothing, sEx)
        Catch ex As Exception
          procResult.Finalise(errorMessage, startTick, Nothing, ex, Nothing)
        Finally
          ' This is in Finally, so the related caches are cleared even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          'close db connection
          .CloseConn()
          .Dispose()
        End Try
      End With
      Return procResult
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function
#End Region

#Region "Delete Procedure"
  ''' <summary>
  ''' Runs usp_DeleteServiceItem with only the ID. No output is read, so success means only that no
  ''' exception reached the catch blocks.
  ''' </summary>
  Public Function Delete(
           ServiceItemID As Integer?
       ) As ProcResult
    Dim parms As New List(Of SqlParameter)
    Dim errorMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now
    Try

      parms.Add(ParameterHelper.CreateParameter("ServiceItemID", SqlDbType.Int, ParameterDirection.Input, ServiceItemID))

      Dim procResult As New ProcResult With {
        .ProcName = "usp_DeleteServiceItem",
        .RootName = "ServiceItem",
        .Parameters = parms,
        .ProcType = Enums.ProcType.DELETE
      }

      APSV.ShowDALHourGlass?.Invoke()
      With New Connection
        ' Open db connection
        Dim cmd As SqlCommand
        Dim startTick As Long = DateTime.Now.Ticks
        Try
          If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New System.Exception(.ConnectionError)
          End If
          'define sql command object
          cmd = New SqlCommand
          cmd.Connection = .Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteServiceItem)
          cmd.CommandText = procResult.ProcName
          'add sql parameters to sql command object
          cmd.Parameters.AddRange(parms.ToArray)

          'execute sql command. Output and Return parameters will be populated afterwards
          cmd.ExecuteNonQuery()

          ' Outside web mode, a different fixed code from Save's is passed to
          ' DBWebCacheExpiry.Save.
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16176)
          End If

          procResult.Finalise(errorMessage, startTick)
        Catch sEx As SqlException
          procResult.Finalise(errorMessage, startTick, Nothing, Nothing, sEx)
        Catch ex As Exception
          procResult.Finalise(errorMessage, startTick, Nothing, ex, Nothing)
        Finally
          ' This is in Finally, so it runs on failure too, and its set of areas is wider than the
          ' one Save clears.
          CacheExpiry.ExpireDeleteRelatedCache()

          'close db connection
          .CloseConn()
          .Dispose()
        End Try

      End With
      Return procResult
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function
#End Region

End Class
End Namespace
