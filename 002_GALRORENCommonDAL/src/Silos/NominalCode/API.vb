' Runs the nominal code stored procedures against the database named by the constructor's
' credentials: a cached read, a save and a delete. Get drops expired items from CacheItemList and
' reuses the newest compatible item, or else queries, trims to the configured row limit and
' caches. It then returns a filtered result from ApplyLinq. Save and Delete execute their
' procedure and then, in a Finally, clear this and related caches through CacheExpiry. Every
' public method stamps APSV.LastActivityDateTime and ends with the hide-hourglass callback, and
' database errors are recorded through Finalise rather than thrown.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.NominalCode

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Earlier Get results for this instance. CacheExists searches it by CacheItemID, and
    ''' CacheExpiry clears it from outside after each save or delete.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "NominalCode"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub
    ''' <summary>
    ''' True only when exactly one cached item carries this id, so both a missing id and a
    ''' duplicated id give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From cache In CacheItemList Where cache.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Function [Get](Optional ByVal IsActive As Boolean = False) As CacheItem

      ' Starts as an empty item for the requested flag. If no cached item is chosen below, its
      ' MasterData stays Nothing, and that triggers the database query.
      Dim ci As New CacheItem(IsActive) With {.ProcName = "usp_GetNominalCode", .RootName = "NominalCode", .RootDisplayName = "NominalCode"}
      Dim ExTypeName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try

        ' Remove all the expired cache items.
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        ' Get most recent cache item and see if it is usable.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated item is reused only when ExactMatch holds for its flag and the requested
          ' one.
          If cachedItem.IsMaxRows Then
            ' This rule will only apply if you are wanting to support max rows.
            If GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) Then
              ci = cachedItem
              Exit For
            Else
              ' Keep looking...
            End If
          Else
            ' This handles all queries that do not return max rows.
            If cachedItem.IsActive = False OrElse cachedItem.IsActive = IsActive Then
              ci = cachedItem
              Exit For
            End If
          End If
        Next

        If ci.MasterData Is Nothing Then

          'Do query and cache the results
          ci.CacheItemID = DateTime.Now.Ticks
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetNominalCode)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetNominalCode)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetNominalCode)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim sdap As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procStartDateTimeTicks As Long = DateTime.Now.Ticks

          ' SQLParameters builds a new list on each read, so the command below receives separate
          ' parameter objects from the ones stored here.
          ci.Parameters = ci.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
            sdap.SelectCommand = cmd

            ' BeginLoadData suspends notifications, index upkeep and constraint checks while Fill
            ' loads rows, and EndLoadData restores them.
            dt.BeginLoadData()
            sdap.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 500, 620 returned rows keep the first 500 and mark the item.
            ' Get then calls the max-rows handler, and later reuse of the item requires an exact
            ' flag match.
            If dt.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable().Take(CInt(ci.MaxRows)).CopyToDataTable
            End If

            ci.MasterData = dt

            ' A query that throws before this point is not added to the cache.
            CacheItemList.Add(ci)

            ci.Finalise(ExTypeName, procStartDateTimeTicks)

          Catch ex As SqlException
            ci.Finalise(ExTypeName, procStartDateTimeTicks, , , ex)
          Catch ex As Exception
            ci.Finalise(ExTypeName, procStartDateTimeTicks, , ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            sdap.Dispose()
          End Try

          ' On failure the unfiltered item is returned at once, skipping the max-rows handler and
          ' ApplyLinq.
          If ci.Success = False Then
            Return ci
          End If

        End If

        ' Runs for cache hits as well as fresh queries whenever the chosen item was truncated.
        If ci.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(ci)
        End If

        ' Callers get a new item whose table ApplyLinq builds, leaving the cached table untouched.
        Return ci.ApplyLinq(IsActive)

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' NominalCodeID is sent as InputOutput, and the id the procedure returns becomes
    ''' pr.ReturnValue.
    ''' </summary>
    Public Function [Save](ByVal [IsActive] As Boolean, ByVal [NominalCode] As String, ByVal [NominalCodeID] As Int32?, ByVal [NominalName] As String) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim ExTypeName As String = Nothing
      Dim pr As ProcResult

      APSV.LastActivityDateTime = DateTime.Now

      Try

        'Set input params
        Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, [IsActive]))
        Parameters.Add(ParameterHelper.CreateParameter("NominalCode", SqlDbType.VarChar, ParameterDirection.Input, [NominalCode]))
        Parameters.Add(ParameterHelper.CreateParameter("NominalCodeID", SqlDbType.Int, ParameterDirection.InputOutput, [NominalCodeID]))
        Parameters.Add(ParameterHelper.CreateParameter("NominalName", SqlDbType.VarChar, ParameterDirection.Input, [NominalName]))

        pr = New ProcResult With {.ProcName = "usp_SaveNominalCode", .RootName = "NominalCode", .Parameters = Parameters, .ProcType = ProcType.SAVE}

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim procStartDateTimeTicks As Long = DateTime.Now.Ticks

        Try

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveNominalCode), .CommandText = pr.ProcName}
          cmd.Parameters.AddRange(Parameters.ToArray)

          cmd.ExecuteNonQuery()

          ' A DBNull id raises an exception that the general Catch records on pr, so the caller
          ' gets a failed result instead of a Nothing id.
          If cmd.Parameters("@NominalCodeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for NominalCodeID")
          pr.ReturnValue = DirectCast(cmd.Parameters("@NominalCodeID").Value, Int32?)

          pr.Finalise(ExTypeName, procStartDateTimeTicks)

        Catch ex As SqlException
          pr.Finalise(ExTypeName, procStartDateTimeTicks, , , ex)
        Catch ex As Exception
          pr.Finalise(ExTypeName, procStartDateTimeTicks, , ex)
        Finally
          ' Caches are cleared in Finally, so even a failed save empties them before the
          ' connection closes.
          CacheExpiry.ExpireSaveRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try

        ' Returned whether or not the procedure succeeded, so callers must check the result rather
        ' than wait for an exception.
        Return pr

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function [Delete](ByVal [NominalCodeID] As Int32?) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim ExTypeName As String = Nothing
      Dim pr As ProcResult

      APSV.LastActivityDateTime = DateTime.Now

      Try

        'Set input params
        Parameters.Add(ParameterHelper.CreateParameter("NominalCodeID", SqlDbType.Int, ParameterDirection.Input, [NominalCodeID]))

        ' Only the id is passed, and nothing is read back, so the outcome is whatever Finalise
        ' records.
        pr = New ProcResult With {.ProcName = "usp_DeleteNominalCode", .RootName = "NominalCode", .Parameters = Parameters, .ProcType = ProcType.DELETE}

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim procStartDateTimeTicks As Long = DateTime.Now.Ticks

        Try

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteNominalCode), .CommandText = pr.ProcName}
          cmd.Parameters.AddRange(Parameters.ToArray)

          cmd.ExecuteNonQuery()

          pr.Finalise(ExTypeName, procStartDateTimeTicks)

        Catch ex As SqlException
          pr.Finalise(ExTypeName, procStartDateTimeTicks, , , ex)
        Catch ex As Exception
          pr.Finalise(ExTypeName, procStartDateTimeTicks, , ex)
        Finally
          ' As in Save, the related caches are cleared even when the delete failed.
          CacheExpiry.ExpireDeleteRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return pr

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
