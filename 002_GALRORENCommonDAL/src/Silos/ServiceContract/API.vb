' Reads, saves and deletes service contract records through stored procedures, keeping read
' results in an in-memory cache. Get drops expired entries from CacheItemList, reuses the newest
' entry whose ServiceContractID matches, and otherwise queries the database, caps the rows at
' MaxRows and adds the new item to the list. Save and Delete run their procedures directly and
' then trigger related cache expiry. Each public method stamps APSV.LastActivityDateTime and
' always runs the hide hour glass callback from an outer Finally. Database failures are recorded
' on the returned object through Finalise rather than thrown to the caller.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Constants
Imports Microsoft.Data.SqlClient
Imports System.Threading

Namespace Silos.ServiceContract

  Public Class API

    ''' <summary>
    ''' Supplied once at construction and passed to every OpenConn call; each method opens and
    ''' closes its own connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"

    ''' <summary>
    ''' Holds the cache for this instance and is shared by every Get call; lookups sort by expiry,
    ''' so the order items sit in does not matter.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ServiceContract"

    ''' <summary>
    ''' True only when exactly one cached item carries the ID, so zero matches or duplicate IDs both
    ''' give False; IDs are the tick count taken when an item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns either a cached item or a freshly loaded one, so callers check Success on the result
    ''' before using MasterData.
    ''' </summary>
    Public Function [Get](Optional ServiceContractID As Int32? = Nothing) As CacheItem

      ' Starts as an empty item with no MasterData; a cache hit replaces it, and the later
      ' MasterData test decides whether the database is queried.
      Dim gcri As New CacheItem(ServiceContractID) With {
        .ProcName = "usp_GetServiceContract",
        .RootName = "ServiceContract",
        .RootDisplayName = "ServiceContract"
      }

      Dim InternalDebugText As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try

        'Purge the cache of expired items
        For i As Integer = 1 To CacheItemList.Count
          ' The loop count is read once before the first pass, so each item present at the start
          ' is taken once; unexpired items go back on the end and expired ones are dropped. With
          ' three items and one expired, there are three takes and two re-adds.
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        'Look for Cached items
        For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)

          ' Items are visited newest expiry first, so the latest matching load wins; both branches
          ' apply the same ID test, so a capped result is reused just like a complete one.
          If item.IsMaxRows = True Then
            If GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) = False Then
              Continue For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) = False Then
              Continue For
            End If
          End If
          ' Cached items always have MasterData set, because items are only added after a fill, so
          ' this skips the database block below.
          gcri = item
          Exit For
        Next

        If gcri.MasterData Is Nothing Then

          'Initialise cache retrieval
          gcri.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry and row cap all come from per-procedure settings held by the data
          ' layer.
          gcri.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetServiceContract)
          gcri.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetServiceContract)
          gcri.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetServiceContract)

          'Fetch from Database
          Dim conn As New Connection

          'Create the SQLCommand
          Dim conCommand As SqlCommand
          Dim conAdaptor As New SqlDataAdapter
          Dim ResultsDT As New DataTable

          Dim startedTick As Long = Date.Now.Ticks
          gcri.Parameters = gcri.SQLParameters

          Try
            'Fire an hour glass start event
            APSV.ShowDALHourGlass?.Invoke()

            'Open connection
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              ' Routed into the general Catch below, so a connection failure ends up in Finalise
              ' like any other error.
              Throw New Exception(conn.ConnectionError)
            End If

            'Create the SQLCommand
            conCommand = New SqlCommand() With {
                                                .Connection = conn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = gcri.QueryTimeout,
                                                .CommandText = gcri.ProcName
                                                }
            conCommand.Parameters.AddRange(gcri.SQLParameters.ToArray)

            conAdaptor.SelectCommand = conCommand

            'BeginLoadData turns off notifications, index maintenance, and constraints while LoadDataTable loads the data.
            ResultsDT.BeginLoadData()

            'Load the data table using any indexes that it may have. (hopefully they came back in the correct order)
            conAdaptor.Fill(ResultsDT)

            'EndLoadData turns the notifications, index maintenance, and constraints back on, and then turns off the EnforceConstraints property.
            ResultsDT.EndLoadData()

            'Check if we have exceeded MaxRows
            If ResultsDT.Rows.Count > gcri.MaxRows Then
              ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
              ' first 500 rows are kept.
              gcri.IsMaxRows = True
              ResultsDT = ResultsDT.AsEnumerable.Take(gcri.MaxRows).CopyToDataTable
            End If

            gcri.MasterData = ResultsDT

            ' Only successful fills reach this line, so a failed query never leaves an item in the
            ' cache.
            CacheItemList.Add(gcri)

            gcri.Finalise(InternalDebugText, startedTick, exception:=Nothing, sqlException:=Nothing)

          Catch sqlex As SqlException
            gcri.Finalise(InternalDebugText, startedTick, exception:=Nothing, sqlException:=sqlex)
          Catch ex As Exception
            gcri.Finalise(InternalDebugText, startedTick, exception:=ex, sqlException:=Nothing)
          Finally
            'Ensure the connection is closed
            If conn IsNot Nothing Then
              ' Runs whether the fill succeeded or failed, so the connection and adapter are
              ' released on every path.
              conn.CloseConn()
            End If
            'Dispose of the connection object
            conn.Dispose()
            conAdaptor.Dispose()
          End Try

          ' A failed load returns early, which skips the max rows handler.
          If gcri.Success = False Then
            Return gcri
          End If

        End If

        ' IsMaxRows stays on the cached item, so a capped result raises this callback on cache
        ' hits as well as on fresh loads.
        If gcri.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(gcri)
        End If

        Return gcri

      Finally
        'Fire an hour glass stop event
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' ServiceContractID is sent as InputOutput so the procedure can write back the ID it saved,
    ''' which becomes the ReturnValue.
    ''' </summary>
    Public Function Save(AssetTypeID As Int32?, ClientID As Int32?, IsActive As Boolean, Notes As String, ServiceContractID As Int32?, ServiceContractName As String, ServiceTypeID As Int32?, IsDefault As Boolean, StoreAfterDays As Int32?, IsAllAssetModel As Boolean) As ProcResult
      Dim SqlParams As New List(Of SqlParameter)
      Dim InternalDebugText As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try
        SqlParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
        SqlParams.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        SqlParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        SqlParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        SqlParams.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractID))
        SqlParams.Add(ParameterHelper.CreateParameter("ServiceContractName", SqlDbType.VarChar, ParameterDirection.Input, ServiceContractName))
        SqlParams.Add(ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID))
        SqlParams.Add(ParameterHelper.CreateParameter("IsDefault", SqlDbType.Bit, ParameterDirection.Input, IsDefault))
        SqlParams.Add(ParameterHelper.CreateParameter("StoreAfterDays", SqlDbType.Int, ParameterDirection.Input, StoreAfterDays))
        SqlParams.Add(ParameterHelper.CreateParameter("IsAllAssetModel", SqlDbType.Bit, ParameterDirection.Input, IsAllAssetModel))

        ' Carries the procedure name, parameters and type so that Finalise can report on this
        ' call.
        Dim pr As New ProcResult() With {
          .ProcName = "usp_SaveServiceContract",
          .RootName = "ServiceContract",
          .Parameters = SqlParams,
          .ProcType = Enums.ProcType.SAVE
        }

        'Fire an hour glass start event
        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim conCommand As SqlCommand
        Dim startedTick As Long = Date.Now.Ticks

        Try

          'Open connection
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          'Create the SQLCommand
          conCommand = New SqlCommand() With {
                                              .Connection = conn.Conn,
                                              .CommandType = CommandType.StoredProcedure,
                                              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveServiceContract),
                                              .CommandText = pr.ProcName
                                              }
          conCommand.Parameters.AddRange(SqlParams.ToArray)

          conCommand.ExecuteNonQuery()

          ' An empty output ID is treated as a failure, and the Catch below records it through
          ' Finalise.
          If conCommand.Parameters("@" & "ServiceContractID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ServiceContractID")
          Else
            pr.ReturnValue = conCommand.Parameters("@" & "ServiceContractID").Value
          End If

          ' The web expiry record is only written when not running as web.
          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16187)
          End If

          ' Reached only after the ID has been read back, so success means ReturnValue is set.
          pr.Finalise(InternalDebugText, startedTick) 'ok

        Catch sqlex As SqlException
          pr.Finalise(InternalDebugText, startedTick, sqlException:=sqlex)
        Catch ex As Exception
          pr.Finalise(InternalDebugText, startedTick, exception:=ex)
        Finally
          ' Related cache is expired in Finally, so it happens even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          'Ensure the connection is closed
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          'Dispose of the connection object
          conn.Dispose()
        End Try

        Return pr
      Finally
        'Fire an hour glass stop event
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Only ServiceContractID is passed to the procedure.
    ''' </summary>
    Public Function Delete(ServiceContractID As Int32?, Optional ClientID As Int32? = Nothing) As ProcResult
      Dim SqlParams As New List(Of SqlParameter)
      Dim InternalDebugText As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try
        SqlParams.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

        Dim pr As New ProcResult() With {
          .ProcName = "usp_DeleteServiceContract",
          .RootName = "ServiceContract",
          .Parameters = SqlParams,
          .ProcType = Enums.ProcType.DELETE
        }

        'Fire an hour glass start event
        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim conCommand As SqlCommand
        Dim startedTick As Long = Date.Now.Ticks

        Try

          'Open connection
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          'Create the SQLCommand
          conCommand = New SqlCommand() With {
                                              .Connection = conn.Conn,
                                              .CommandType = CommandType.StoredProcedure,
                                              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteServiceContract),
                                              .CommandText = pr.ProcName
                                              }
          conCommand.Parameters.AddRange(SqlParams.ToArray)

          ' No output is read back here, so success depends only on the procedure completing
          ' without an exception.
          conCommand.ExecuteNonQuery()

          ' As in Save, the web expiry record is only written outside the web context.
          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16175)
          End If

          pr.Finalise(InternalDebugText, startedTick) 'ok

        Catch sqlex As SqlException
          pr.Finalise(InternalDebugText, startedTick, sqlException:=sqlex)
        Catch ex As Exception
          pr.Finalise(InternalDebugText, startedTick, exception:=ex)
        Finally
          ' Runs whether or not the delete succeeded, before the connection is closed.
          CacheExpiry.ExpireDeleteRelatedCache()

          'Ensure the connection is closed
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          'Dispose of the connection object
          conn.Dispose()
        End Try

        ' The ProcResult has already been finalised on every path, so the caller reads the outcome
        ' from it.
        Return pr
      Finally
        'Fire an hour glass stop event
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

  End Class

End Namespace
