' Reads and saves client invoice email records through stored procedures, and keeps read results
' in an in-memory cache keyed by client invoice id. Get first drops expired entries, then looks
' for a cached result with a matching id. Only when none is found does it call
' usp_GetClientInvoiceEmail, trimming and flagging any result that goes over the configured row
' limit. Save calls usp_SaveClientInvoiceEmail, returns the id the proc hands back, and afterwards
' clears this and the related client invoice caches whether or not it succeeded. Both methods
' stamp APSV.LastActivityDateTime and drive the shared hourglass callbacks on APSV.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceEmail
  Public Class API

#Region "Variables / Constructors"

    ''' <summary>
    ''' Connection details given at construction and passed to every connection that Get and Save
    ''' open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cached read results for this instance; the purge in Get takes entries out and puts live ones
    ''' back rather than editing them in place.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceEmail"
    ''' <summary>
    ''' True only when exactly one cached entry carries this id, so zero matches and duplicate
    ''' matches both give False; ids are tick values stamped when a result is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Dim items = From item As CacheItem In CacheItemList Where item.CacheItemID = id
        Return items.Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' Returns the cached item for the id when one matches, otherwise a freshly queried item; a
    ''' failed query comes back with Success false and is not cached, and passing Nothing searches
    ''' and queries with a null id.
    ''' </summary>
    Public Function [Get](Optional ClientInvoiceID? As Integer = Nothing) As CacheItem

      ' Get the Cache item...
      '
      Dim oCacheItem As New CacheItem(ClientInvoiceID:=ClientInvoiceID)

      ' and set some vars cos I'm damn lazy
      With oCacheItem
        .ProcName = "usp_GetClientInvoiceEmail"
        .RootName = "ClientInvoiceEmail"
        .RootDisplayName = "ClientInvoiceEmail"
      End With

      Dim ErrNumber As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ' b4 anything else, clear expired items from cache
        '
        Dim taken As CacheItem = Nothing
        ' The upper bound is read once, so each existing entry is taken once and expired ones are
        ' simply not put back, e.g. three entries with one past expiry leaves two.
        For i = 1 To CacheItemList.Count
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' Latest expiry comes first, so when several entries match the id the one that lives
        ' longest is chosen.
        For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)

          ' may have got results prev that maxed out rows...
          If item.IsMaxRows Then

            ' its a max rows item...
            If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
              oCacheItem = item
              Exit For

            End If
            Continue For
          Else

            ' not a max rows item...
            If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
              oCacheItem = item
              Exit For

            End If
            Continue For
          End If
        Next

        ' if not found or expired...
        ' -------------------------
        If oCacheItem.MasterData Is Nothing Then

          ' Entries are only added after MasterData is set, so a hit always has it and reaching
          ' here means a miss; the tick count becomes the id that CacheExists looks up.
          oCacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, cache lifetime and row limit all come from per-proc settings on the data
          ' layer.
          oCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceEmail)
          oCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceEmail)
          oCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceEmail)

          Using cn As New Connection, da As New SqlDataAdapter

            Dim c As SqlCommand
            Dim dt As New DataTable
            Dim StartTicks As Long = Date.Now.Ticks

            ' (re)set the cache Parameters
            oCacheItem.Parameters = oCacheItem.SQLParameters

            Try

              ' show ...
              APSV.ShowDALHourGlass?.Invoke()

              ' get a connection, and open it
              If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                ' A failed open is rethrown so the general catch records the connection error
                ' through Finalise.
                Throw New Exception(cn.ConnectionError)

              End If

              ' create command
              c = New SqlCommand() With {.Connection = cn.Conn,
                                         .CommandType = CommandType.StoredProcedure,
                                         .CommandTimeout = oCacheItem.QueryTimeout,
                                         .CommandText = oCacheItem.ProcName}

              ' add the parameters
              c.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)

              da.SelectCommand = c
              ' BeginLoadData suspends notifications, index upkeep and constraints while Fill
              ' loads the rows.
              dt.BeginLoadData()
              da.Fill(dt)
              dt.EndLoadData()

              ' handle max rows
              '
              Dim count = dt.Rows.Count
              ' An over-limit result keeps only the first MaxRows rows and is flagged, e.g. a
              ' limit of 500 with 620 rows returned keeps 500 and sets IsMaxRows.
              If count > oCacheItem.MaxRows Then
                oCacheItem.IsMaxRows = True
                dt = dt.AsEnumerable.Take(oCacheItem.MaxRows).CopyToDataTable()

              End If
              ' Set before the Add below, so an exception earlier leaves MasterData unset and the
              ' item out of the cache.
              oCacheItem.MasterData = dt

              ' Add the result to the cache list
              '
              CacheItemList.Add(oCacheItem)

              ' handle success
              '
              oCacheItem.Finalise(ErrNumber, StartTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException

              ' handle error
              '
              oCacheItem.Finalise(ErrNumber, StartTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception

              ' handle error
              '
              oCacheItem.Finalise(ErrNumber, StartTicks, Nothing, ex, Nothing, False)

            Finally

              ' close the connection
              '
              If cn IsNot Nothing Then cn.CloseConn()

            End Try
          End Using

          ' if there was an error...
          '
          If Not oCacheItem.Success Then
            ' A failed item returns here and skips the max-rows callback.
            Return oCacheItem

          End If

        End If

        ' show the max rows, if they occured
        '
        If oCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(oCacheItem)

        Return oCacheItem

      Finally

        ' Runs on every exit, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' Writes one record with the given ids and returns a ProcResult whose ReturnValue is the id
    ''' read back from the proc.
    ''' </summary>
    Public Function Save(ClientInvoiceEmailID? As Integer,
                         ClientInvoiceEmailTypeID? As Integer,
                         ClientInvoiceID? As Integer) As ProcResult
      Dim Parameters As New List(Of SqlParameter)
      Dim ErrNumber As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ' InputOutput so the proc can send back the id it wrote, which becomes ReturnValue.
        Parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceEmailID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceEmailID))
        Parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceEmailTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceEmailTypeID))
        Parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))

        Dim oProcResult As New ProcResult With {.ProcName = "usp_SaveClientInvoiceEmail", .RootName = "ClientInvoiceEmail", .Parameters = Parameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}

        ' show...
        APSV.ShowDALHourGlass?.Invoke()

        Using cn As New Connection

          Dim cm As SqlCommand
          Dim StartTicks As Long = Date.Now.Ticks

          Try

            ' get conn...
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)

            End If

            ' create command
            cm = New SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveClientInvoiceEmail), .CommandText = oProcResult.ProcName}
            cm.Parameters.AddRange(Parameters.ToArray)

            ' run the proc
            cm.ExecuteNonQuery()

            ' A null id coming back is treated as failure and is handled by the general catch like
            ' any other error.
            If cm.Parameters("@ClientInvoiceEmailID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientInvoiceEmailID")
            oProcResult.ReturnValue = cm.Parameters("@ClientInvoiceEmailID").Value

            ' force all web users to expire there cache if appropriate ...
            '
            If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22252)

            ' handle success
            '
            oProcResult.Finalise(ErrNumber, StartTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException

            ' handle error
            '
            oProcResult.Finalise(ErrNumber, StartTicks, Nothing, Nothing, ex, False)

          Catch ex As Exception

            ' handle error
            '
            oProcResult.Finalise(ErrNumber, StartTicks, Nothing, ex, Nothing, False)

          Finally
            ' expire any related cache items..
            CacheExpiry.ExpireSaveRelatedCache()

            ' close the connection
            '
            If cn IsNot Nothing Then cn.CloseConn()

          End Try
        End Using

        ' Returned whether or not the save succeeded, with the outcome recorded by Finalise; the
        ' related caches have been cleared in either case.
        Return oProcResult

      Finally

        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

End Namespace
