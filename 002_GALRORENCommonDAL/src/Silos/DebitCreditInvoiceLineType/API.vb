' Reads, saves and deletes debit/credit invoice line types through stored procedures, and keeps
' reads in an in-memory cache held per instance. Get first drops expired cache entries, then looks
' for the newest entry with the same ID, and only queries the database when that entry has no
' data; the fetched table is then cached. Save and Delete run their procedure and then clear this
' cache and the related caches listed in CacheExpiry, whether the call succeeded or not. Errors
' raised while talking to the database are recorded through Finalise on the returned result
' instead of being thrown, and the DAL hourglass callbacks are shown and hidden around the work.
Imports SqlClient = Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.DebitCreditInvoiceLineType

	Partial Public Class API

    ''' <summary>
    ''' The ID, including Nothing, is stored on the new cache item and becomes the key this call is
    ''' matched and cached under.
    ''' </summary>
    Public Function [Get](Optional DebitCreditInvoiceLineTypeID As Nullable(Of Integer) = Nothing) As CacheItem
      Dim Result As New CacheItem(DebitCreditInvoiceLineTypeID)
      With Result
        .ProcName = "usp_GetDebitCreditInvoiceLineType"
        .RootName = "DebitCreditInvoiceLineType"
        .RootDisplayName = "DebitCreditInvoiceLineType"
      End With

      Dim caller As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        'Remove expired cache items
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          ' The upper bound is read once, so the loop takes as many items as were present at the
          ' start. Each item whose ExpiryDateTime is later than now is put back, and any item
          ' taken and not re-added is dropped.
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next

        ' Both branches below accept an entry only on an exact ID match, so a truncated
        ' (IsMaxRows) entry is reused just like a complete one. Ordering newest expiry first picks
        ' the most recently cached copy when several entries share the ID.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime) 'Sort by descending so we get the latest copy
          If cachedItem.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID) Then
              Result = cachedItem
              Exit For
            Else
              Continue For
            End If
          End If

          If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID) Then
            Result = cachedItem
            Exit For
          End If
        Next

        ' A matched entry that already holds MasterData is returned without a query. Otherwise
        ' this procedure's timeout, expiry and row limit are loaded and the table is fetched.
        If Result.MasterData Is Nothing Then
          ' CacheExists looks entries up by this tick value. Two fetches in the same tick would
          ' share it, and CacheExists would then return False for both.
          Result.CacheItemID = Date.Now.Ticks 'Set unique identity
          Result.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType)
          Result.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType)
          Result.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType)

          Dim Conn As New Framework.Connection
          Dim SqlCommand As SqlClient.SqlCommand
          Dim SqlAdapter As New SqlClient.SqlDataAdapter
          Dim ResultDataTable As New DataTable
          Dim StartTicks As Long = Date.Now.Ticks

          ' SQLParameters builds new parameter objects on every read. The list kept in Parameters
          ' and the one attached to the command below are therefore separate instances, which
          ' matters because a SqlParameter cannot belong to two commands' collections.
          Result.Parameters = Result.SQLParameters

          Try
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into an exception so the general Catch finalises it like any
            ' other error.
            If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(Conn.ConnectionError)
            End If

            'Setup the command
            SqlCommand = New SqlClient.SqlCommand With {
              .Connection = Conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Result.QueryTimeout,
              .CommandText = Result.ProcName
            }
            SqlCommand.Parameters.AddRange(Result.SQLParameters.ToArray)

            SqlAdapter.SelectCommand = SqlCommand

            'Get the data
            ResultDataTable.BeginLoadData()
            SqlAdapter.Fill(ResultDataTable)
            ResultDataTable.EndLoadData()

            'Check if the MaxRows property has been exceeded
            If ResultDataTable.Rows.Count > Result.MaxRows Then
              ' When MaxRows is Nothing, the lifted comparison yields Nothing and no truncation
              ' happens. For example, with MaxRows 500 and 620 rows returned, the entry is flagged
              ' and only the first 500 rows are kept.
              Result.IsMaxRows = True
              ResultDataTable = ResultDataTable.AsEnumerable.Take(Result.MaxRows.Value).CopyToDataTable
            End If

            Result.MasterData = ResultDataTable

            ' The entry joins the cache only after Fill succeeds. A failure before this point
            ' leaves the cache unchanged.
            CacheItemList.Add(Result)

            Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            ' SQL errors go in the fifth argument and other exceptions in the fourth, so Finalise
            ' can tell them apart.
            Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
          Finally
            ' The connection is closed and disposed on both success and failure, along with the
            ' adapter.
            If Conn IsNot Nothing Then Conn.CloseConn()
            Conn.Dispose()
            SqlAdapter.Dispose()
          End Try

          ' Failed fetches return here, so the max-rows handler only sees successful fetches or
          ' cached entries.
          If Not Result.Success Then
            Return Result 'Get failed
          End If
        End If

        ' This also runs for cache hits, so a truncated entry raises the handler each time it is
        ' served.
        If Result.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(Result)

        Return Result

      Finally
        ' Hide runs on every exit, including cache hits where Show was not invoked.
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function



    ''' <summary>
    ''' The ID parameter is InputOutput so the procedure can send back the key it saved under, which
    ''' becomes ReturnValue. Passing Nothing hands the procedure a null key.
    ''' </summary>
    Public Function Save(DebitCreditInvoiceLineTypeID As Nullable(Of Integer), InvoiceTypeID As Nullable(Of Integer), IsNCRRefReq As Boolean, LineTypeName As String, NominalCodeID As Nullable(Of Integer)) As Framework.ProcResult
      Dim Params As New List(Of SqlClient.SqlParameter)
      Dim caller As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        Params.Add(Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.InputOutput, DebitCreditInvoiceLineTypeID))
        Params.Add(Helpers.ParameterHelper.CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID))
        Params.Add(Helpers.ParameterHelper.CreateParameter("IsNCRRefReq", SqlDbType.Bit, ParameterDirection.Input, IsNCRRefReq))
        Params.Add(Helpers.ParameterHelper.CreateParameter("LineTypeName", SqlDbType.VarChar, ParameterDirection.Input, LineTypeName))
        Params.Add(Helpers.ParameterHelper.CreateParameter("NominalCodeID", SqlDbType.Int, ParameterDirection.Input, NominalCodeID))

        Dim Result As New Framework.ProcResult With {
          .ProcName = "usp_SaveDebitCreditInvoiceLineType",
          .RootName = "DebitCreditInvoiceLineType",
          .Parameters = Params,
          .ProcType = Constants.Enums.ProcType.SAVE
        }

        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim Conn As New Framework.Connection
        Dim SqlCommand As SqlClient.SqlCommand
        Dim StartTicks As Long = Date.Now.Ticks

        ' The Finally below clears the related caches whether the save succeeds or fails, so even
        ' after a failed save the next Get queries the database.
        Try
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Conn.ConnectionError)
          End If

          SqlCommand = New SqlClient.SqlCommand With {
            .Connection = Conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDebitCreditInvoiceLineType),
            .CommandText = Result.ProcName
          }
          SqlCommand.Parameters.AddRange(Params.ToArray)

          'Execute the query
          SqlCommand.ExecuteNonQuery()

          'Get the return value
          If SqlCommand.Parameters("@DebitCreditInvoiceLineTypeID").Value Is DBNull.Value Then
            ' A null output is treated as a failure and finalised through the general exception
            ' path. The lookup relies on the parameter above carrying the @-prefixed name.
            Throw New Exception("No value was returned for DebitCreditInvoiceLineTypeID")
          Else
            Result.ReturnValue = DirectCast(SqlCommand.Parameters("@DebitCreditInvoiceLineTypeID").Value, Integer?)
          End If

          Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire any related cache items
          CacheExpiry.ExpireSaveRelatedCache()

          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
        End Try

        ' The result is returned even on failure, so callers inspect it instead of catching
        ' exceptions.
        Return Result
      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Works like Save, but the ID is input-only, nothing is read back and ReturnValue stays unset.
    ''' The related caches are cleared in the Finally whatever the outcome.
    ''' </summary>
    Public Function Delete(DebitCreditInvoiceLineTypeID As Nullable(Of Integer)) As Framework.ProcResult
      Dim Params As New List(Of SqlClient.SqlParameter)
      Dim caller As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        Params.Add(Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, DebitCreditInvoiceLineTypeID))

        Dim Result As New Framework.ProcResult With {
          .ProcName = "usp_DeleteDebitCreditInvoiceLineType",
          .RootName = "DebitCreditInvoiceLineType",
          .Parameters = Params,
          .ProcType = Constants.Enums.ProcType.DELETE
        }

        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim Conn As New Framework.Connection
        Dim StartTicks As Long = Date.Now.Ticks

        Try
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Conn.ConnectionError)
          End If

          Dim SqlCommand As New SqlClient.SqlCommand With {
            .Connection = Conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDebitCreditInvoiceLineType),
            .CommandText = Result.ProcName
          }
          SqlCommand.Parameters.AddRange(Params.ToArray)

          'Execute the query
          SqlCommand.ExecuteNonQuery()

          Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire any related cache items
          CacheExpiry.ExpireDeleteRelatedCache()

          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
        End Try

        Return Result
      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function


    ''' <summary>
    ''' These credentials are supplied at construction and used to open a new connection for every
    ''' call. No connection is held between calls.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of this instance's cached reads. Get scans and prunes it, and CacheExpiry
    ''' clears the one reached through the shared DataLayer.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DebitCreditInvoiceLineType"

    ''' <summary>
    ''' Default property that returns True only when exactly one cached entry has the given
    ''' CacheItemID, so no match and duplicate IDs both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (CacheItemList.Where(
                    Function(item) item.CacheItemID = id).Count = 1)
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
  End Class

End Namespace
