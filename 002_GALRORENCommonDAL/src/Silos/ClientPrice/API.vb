' Reads, saves and deletes ClientPrice records through stored procedures, and keeps read results
' in an in-memory cache whose entries expire. Get first removes expired entries and reuses a
' cached entry with a matching ClientPriceID. Only on a miss does it open a connection, fill a
' DataTable, cap it at the configured row limit and store it. Save and Delete run their procedures
' without reading a result set, then clear this cache and related ones through CacheExpiry. Errors
' raised during the database call are recorded through Finalise on the returned object rather than
' thrown.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent


Namespace Silos.ClientPrice

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds the read results between calls, and BlockingCollection allows entries to be taken and
    ''' added concurrently. Entries leave either through the expiry purge in Get or all at once
    ''' through CacheExpiry.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientPrice"

    ''' <summary>
    ''' Default property, so it can be called as api(id). It is True only when exactly one cached
    ''' entry has that CacheItemID, so zero matches or duplicate IDs both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitting ClientPriceID gives a cache key of Nothing, which is matched and cached separately
    ''' from lookups for a specific ID.
    ''' </summary>
    Public Function [Get](Optional ByVal ClientPriceID As Integer? = Nothing) As CacheItem

      ' Starts as a new entry and is replaced only if a cached match is found, and the MasterData
      ' test below is what separates a hit from a miss.
      Dim CacheItem As CacheItem = New CacheItem(ClientPriceID)
      CacheItem.ProcName = "usp_GetClientPrice"
      CacheItem.RootName = "ClientPrice"
      CacheItem.RootDisplayName = "ClientPrice"

      Dim UserName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' Takes each entry once and re-adds only the unexpired ones. The loop is bounded by the
        ' starting count, so with the collection's default first-in-first-out order re-added
        ' entries are not revisited. Example: 3 entries with one expired leaves 2. If TryTake
        ' fails, the purge stops early.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If Not CacheItemList.TryTake(item) Then Exit For
          If item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        ' Sorting by latest expiry first means the freshest entry wins when several share a
        ' ClientPriceID. Both branches end the search on the first match, whether or not the entry
        ' was truncated.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          If item.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
              Continue For
            Else
              CacheItem = item
              Exit For
            End If
          End If

          If GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
            CacheItem = item
            Exit For
          End If
        Next

        If CacheItem.MasterData Is Nothing Then

          ' The current tick count becomes the entry's ID, which is the value CacheExists looks
          ' up.
          CacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, lifetime and row cap all come from per-procedure settings keyed by
          ' usp_GetClientPrice.
          CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice)
          CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice)
          CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice)

          Dim conn = New Framework.Connection
          Dim sqlComm As SqlCommand
          Dim sqlAdapt As New SqlDataAdapter
          Dim sqlTable As New DataTable
          Dim StartedAt As Long = DateTime.Now.Ticks
          CacheItem.Parameters = CacheItem.SQLParameters

          Try

            ' Shown only on a cache miss, while the outer Finally hides it on every exit, hits
            ' included.
            APSV.ShowDALHourGlass?.Invoke

            ' A failed open is turned into an exception so the catch blocks below record it like
            ' any other failure.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If
            sqlComm = New SqlCommand() With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = CacheItem.QueryTimeout,
                .CommandText = CacheItem.ProcName}

            ' SQLParameters builds new SqlParameter objects on each read, so these are not the
            ' objects stored in Parameters above. A SqlParameter cannot sit in two parameter
            ' collections at once.
            sqlComm.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

            sqlAdapt.SelectCommand = sqlComm
            ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
            ' constraints while Fill loads the rows.
            sqlTable.BeginLoadData()

            sqlAdapt.Fill(sqlTable)

            sqlTable.EndLoadData()

            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
            ' 500 rows are kept. Exactly 500 rows is not flagged.
            If sqlTable.Rows.Count > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              sqlTable = sqlTable.AsEnumerable().Take(CacheItem.MaxRows).CopyToDataTable
            End If

            CacheItem.MasterData = sqlTable
            ' Only reached when Fill succeeded, so failed reads are never added to the cache.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(UserName, StartedAt, Nothing, Nothing, Nothing, False)

          Catch SqlEx As SqlException
            ' Database errors and other errors are passed to Finalise in different argument
            ' positions.
            CacheItem.Finalise(UserName, StartedAt, Nothing, Nothing, SqlEx, False)
          Catch ex As Exception
            CacheItem.Finalise(UserName, StartedAt, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            sqlAdapt.Dispose()
          End Try

          ' Failed reads return here, which skips the max-rows handler.
          If CacheItem.Success = False Then
            Return CacheItem
          End If

        End If

        ' Also runs for cache hits, so a truncated cached entry triggers the handler every time it
        ' is returned.
        If CacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        Return CacheItem

      Finally
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveClientPrice with all seven values and returns the ClientPriceID the procedure
    ''' hands back, in ReturnValue.
    ''' </summary>
    Public Function Save(ByVal AssetModelID As Integer?,
                             ByVal AssetTypeID As Integer?,
                             ByVal ClientID As Integer?,
                             ByVal ClientPriceID As Integer?,
                             ByVal HazardGroupID As Integer?,
                             ByVal InvoiceLineTypeID As Integer?,
                             ByVal SmartMeterGroupID As Integer?) As DAL.Framework.ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim UserName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))

        Parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))

        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

        ' InputOutput lets the procedure write the resulting ID back into this parameter, which is
        ' read after execution.
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceID))

        Parameters.Add(Helpers.ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID))

        Parameters.Add(Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID))

        Parameters.Add(Helpers.ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID))

        Dim ProcResult = New DAL.Framework.ProcResult
        ProcResult.ProcName = "usp_SaveClientPrice"
        ProcResult.RootName = "ClientPrice"
        ProcResult.Parameters = Parameters
        ProcResult.ProcType = Constants.Enums.ProcType.SAVE

        ' Shown only after the parameters are built, but the outer Finally hides it even if
        ' building them throws.
        APSV.ShowDALHourGlass?.Invoke

        Dim conn As New Framework.Connection
        Dim sqlComm As SqlCommand
        Dim StartedAt As Long = DateTime.Now.Ticks
        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          sqlComm = New SqlCommand() With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientPrice),
            .CommandText = ProcResult.ProcName}

          sqlComm.Parameters.AddRange(Parameters.ToArray)

          sqlComm.ExecuteNonQuery()

          ' A null output is turned into an error that the general catch records, and ReturnValue
          ' is not assigned.
          If sqlComm.Parameters("@ClientPriceID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ClientPriceID")
          End If

          ProcResult.ReturnValue = CType(sqlComm.Parameters("@ClientPriceID").Value, Integer?)

          ' Only non-web runs record a cache-expiry entry through DBWebCacheExpiry.
          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(21539)
          End If

          ProcResult.Finalise(UserName, StartedAt, Nothing, Nothing, Nothing, False)

        Catch SqlEx As SqlException
          ProcResult.Finalise(UserName, StartedAt, Nothing, Nothing, SqlEx, False)
        Catch ex As Exception
          ProcResult.Finalise(UserName, StartedAt, Nothing, ex, Nothing, False)
        Finally
          ' Runs in Finally, so related caches are cleared even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return ProcResult

      Finally
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function


    ''' <summary>
    ''' Runs usp_DeleteClientPrice with ClientPriceID as its only parameter.
    ''' </summary>
    Public Function Delete(ByVal ClientPriceID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim UserName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID))


        Dim ProcResult = New DAL.Framework.ProcResult
        ProcResult.ProcName = "usp_DeleteClientPrice"
        ProcResult.RootName = "ClientPrice"
        ProcResult.Parameters = Parameters
        ProcResult.ProcType = Constants.Enums.ProcType.DELETE

        APSV.ShowDALHourGlass?.Invoke

        Dim conn As New Framework.Connection

        Dim StartedAt As Long = DateTime.Now.Ticks
        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          Dim sqlComm = New SqlCommand() With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientPrice),
                .CommandText = ProcResult.ProcName}

          sqlComm.Parameters.AddRange(Parameters.ToArray)

          sqlComm.ExecuteNonQuery()


          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(21529)
          End If

          ProcResult.Finalise(UserName, StartedAt, Nothing, Nothing, Nothing, False)

        Catch SqlEx As SqlException
          ProcResult.Finalise(UserName, StartedAt, Nothing, Nothing, SqlEx, False)
        Catch ex As Exception
          ProcResult.Finalise(UserName, StartedAt, Nothing, ex, Nothing, False)
        Finally
          ' Clears a wider set of caches than Save, again whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return ProcResult

      Finally
        APSV.HideDALHourGlass?.Invoke
      End Try
    End Function

  End Class

End Namespace
