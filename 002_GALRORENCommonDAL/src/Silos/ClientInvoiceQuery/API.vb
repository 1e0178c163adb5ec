' Provides cached reads, saves and deletes of client invoice query records through stored
' procedures. Get builds a CacheItem, purges expired entries from the shared CacheItemList, reuses
' a live entry whose ClientInvoiceQueryID matches, or else runs usp_GetClientInvoiceQuery and
' caches the row-capped result, then returns ApplyLinq on it. Save and Delete build their
' parameter lists, run user, role and row security checks when a WebUID is supplied, execute their
' procedure and expire related caches in a Finally block. In web mode every public method refuses
' to work without a WebUID, and each one pairs the hourglass hide callback with an outer Finally
' so it runs on every return.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceQuery

  Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Cache shared by all Get calls on this instance. BlockingCollection uses a FIFO
    ''' ConcurrentQueue by default, which the purge loop in Get relies on to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceQuery"
    ''' <summary>
    ''' Default property, so callers can write api(id). It is True only when exactly one cached item
    ''' has that CacheItemID, so a duplicate ID gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' WebUID takes no part in cache matching. It only resolves the user name and is passed to
    ''' ApplyLinq, so different users share the same cached MasterData.
    ''' </summary>
    Public Function [Get](Optional ClientInvoiceQueryID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      ' This fresh item is used only when no cached entry matches below. Otherwise the variable is
      ' replaced by the cached instance.
      Dim cacheItem As New CacheItem(ClientInvoiceQueryID)
      cacheItem.ProcName = "usp_GetClientInvoiceQuery"
      cacheItem.RootName = "ClientInvoiceQuery"
      cacheItem.RootDisplayName = "ClientInvoiceQuery"

      Dim userName As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try

        ' In web mode a missing WebUID ends the call with Finalise flagged True. The cache and the
        ' database are not touched.
        If GALROREN.Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
          cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheItem
        End If

        If WebUID.HasValue Then
          ' On success the first row is read directly, so a successful lookup is assumed to return
          ' at least one row.
          Dim res = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.[Get](WebUID)
          If Not res.Success Then
            cacheItem.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheItem
          End If
          userName = res.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Takes as many items as were counted at the start, drops the expired ones and re-adds the
        ' rest to the back of the queue. Example: with three items where the second has expired,
        ' there are three takes and two re-adds. If another thread empties the list first, TryTake
        ' fails and the pass ends early.
        For takeIndex As Integer = 1 To CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If Not CacheItemList.TryTake(takenItem) Then Exit For
          If Not takenItem.ExpiryDateTime <= Date.Now Then CacheItemList.Add(takenItem)
        Next

        ' Entries with the latest expiry come first, so the freshest match wins. Both branches
        ' test the same ExactMatch condition, so in effect the first match in this order is chosen
        ' whatever IsMaxRows holds.
        For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem)
                                                           Return ci.ExpiryDateTime
                                                         End Function)
          If item.IsMaxRows Then
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceQueryID, ClientInvoiceQueryID) Then
              cacheItem = item
              Exit For
            Else
              Continue For
            End If
          End If

          If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceQueryID, ClientInvoiceQueryID) Then
            cacheItem = item
            Exit For
          End If
        Next

        ' Items are added to the cache only after MasterData is set, so Nothing here means no
        ' cached entry matched.
        If cacheItem.MasterData Is Nothing Then

          ' The tick count serves as the ID that CacheExists looks up.
          cacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row cap are per-procedure settings read from the
          ' DataLayer.
          cacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceQuery)
          cacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceQuery)
          cacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(DAL.Constants.Enums.DBProcData.usp_GetClientInvoiceQuery)

          Dim cnn As New DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim cacheTicks As Long = Date.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            ' Shown here and hidden by the outer Finally, so the hourglass is hidden even when the
            ' query fails.
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into a general Exception, so it reaches the second Catch and
            ' is reported through the fourth Finalise argument.
            If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cnn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItem.QueryTimeout
            cmd.CommandText = cacheItem.ProcName
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            sqlDataAdapter.SelectCommand = cmd

            ' BeginLoadData suspends notifications and index upkeep while Fill loads the rows, and
            ' EndLoadData restores them.
            dataTable.BeginLoadData()
            sqlDataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            'take entry rows
            If dataTable.Rows.Count > cacheItem.MaxRows Then
              ' Reached only when MaxRows has a value and is exceeded. A Nothing MaxRows makes the
              ' comparison Nothing, which If treats as False. Example: with MaxRows 500 and 620
              ' rows returned, the flag is set and the first 500 rows are kept.
              cacheItem.IsMaxRows = True
              ' Take keeps rows in the order the procedure returned them. A MaxRows of 0 gives an
              ' empty sequence, on which CopyToDataTable throws, and that lands in the general
              ' Catch.
              dataTable = (From allRows In dataTable.AsEnumerable() Take cacheItem.MaxRows.Value).CopyToDataTable
            End If

            cacheItem.MasterData = dataTable

            ' Only a successfully filled item is cached. Failures are finalised below without
            ' being added.
            CacheItemList.Add(cacheItem)

            ' cacheTicks was captured before the query ran, so it marks when the fetch began.
            cacheItem.Finalise(userName, cacheTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException

            ' SqlExceptions go in the fifth Finalise argument and all other exceptions in the
            ' fourth.
            cacheItem.Finalise(userName, cacheTicks, Nothing, Nothing, ex, False)

          Catch ex As Exception

            cacheItem.Finalise(userName, cacheTicks, Nothing, ex, Nothing, False)

          Finally

            ' Closes the connection and disposes the adapter whatever the outcome.
            If cnn IsNot Nothing Then cnn.CloseConn()
            cnn.Dispose()
            sqlDataAdapter.Dispose()

          End Try

          ' A failed fetch returns straight away, skipping the max-rows handler and ApplyLinq.
          If Not cacheItem.Success Then
            Return cacheItem
          End If

        End If

        ' Fires for cached and freshly fetched items alike whenever the row cap was hit.
        If cacheItem.IsMaxRows Then
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        ' The caller receives what ApplyLinq produces from the chosen item for this WebUID.
        Return cacheItem.ApplyLinq(WebUID)

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs its steps in order: parameters, web-mode gate, security checks, then the procedure.
    ''' Each failed check returns a finalised ProcResult carrying the message, without touching the
    ''' database.
    ''' </summary>
    Public Function Save(ClientInvoiceID As Integer?,
                         ClientInvoiceQueryID As Integer?,
                         QueryClosedByUID As Integer?,
                         QueryClosedNotes As String,
                         QueryNotes As String,
                         QueryByText As String,
                         ClientID As Integer?,
                         WebUID As Integer?) As DAL.Framework.ProcResult

      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim procResult As DAL.Framework.ProcResult
      Dim userName As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
        ' InputOutput, so the procedure can return the record's ID, which is read back after
        ' ExecuteNonQuery.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceQueryID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QueryClosedByUID", SqlDbType.Int, ParameterDirection.Input, QueryClosedByUID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QueryClosedNotes", SqlDbType.VarChar, ParameterDirection.Input, QueryClosedNotes))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QueryNotes", SqlDbType.VarChar, ParameterDirection.Input, QueryNotes))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("QueryByText", SqlDbType.VarChar, ParameterDirection.Input, QueryByText))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        procResult = New DAL.Framework.ProcResult With {.ProcName = "usp_SaveClientInvoiceQuery", .RootName = "ClientInvoiceQuery", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

        If GALROREN.Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If
        'standard area check security
        If WebUID.HasValue Then

          Dim res As Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.[Get](WebUID)
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          userName = res.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

          ' The role is checked against area 839. An empty result means the role lacks full access
          ' there, and the save is refused.
          res = GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(839, res.Data.Rows(0).Field(Of Int32)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(res.Data) Then
            procResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

          ' Row security is checked on the ClientID passed in. An empty result refuses the save.
          res = GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.[Get](ClientID, WebUID, True, False)
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(res.Data) Then
            procResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

        End If

        ' Shown only after the checks pass, but the outer Finally hides it on the early returns
        ' too.
        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim cnn As New DAL.Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim cacheTicks As Long = Date.Now.Ticks

        Try

          If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cnn.ConnectionError)
          End If

          cmd = New SqlClient.SqlCommand
          cmd.Connection = cnn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_SaveClientInvoiceQuery)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          cmd.ExecuteNonQuery()

          ' The lookup uses the name with the "@" prefix, so it depends on CreateParameter naming
          ' parameters that way. A DBNull output becomes an exception and is reported through the
          ' general Catch.
          If cmd.Parameters("@ClientInvoiceQueryID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ClientInvoiceQueryID")
          Else
            procResult.ReturnValue = cmd.Parameters("@ClientInvoiceQueryID").Value
          End If

          ' The web cache expiry save runs only outside web mode.
          If Not GALROREN.Common.Helpers.APSV.IsWeb() Then
            GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22188)
          End If

          procResult.Finalise(userName, cacheTicks, Nothing, Nothing, Nothing, False)


        Catch ex As SqlClient.SqlException

          procResult.Finalise(userName, cacheTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          procResult.Finalise(userName, cacheTicks, Nothing, ex, Nothing, False)

        Finally

          ' Runs in Finally, so related caches are expired even when the save failed or threw.
          CacheExpiry.ExpireSaveRelatedCache()

          If cnn IsNot Nothing Then
            cnn.CloseConn()
          End If
          cnn.Dispose()

        End Try

        ' ProcResult has been finalised on every path that reaches here, whether it succeeded or
        ' failed.
        Return procResult

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try


    End Function

    ''' <summary>
    ''' Mirrors Save, with the same web-mode gate, area 839 role check and row check. The ID is
    ''' input-only, so no return value is read. ClientID is optional and is passed to RowSecurity as
    ''' given, including Nothing.
    ''' </summary>
    Public Function Delete(ClientInvoiceQueryID As Integer?, Optional ClientID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As DAL.Framework.ProcResult

      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim procResult As DAL.Framework.ProcResult
      Dim userName As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceQueryID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        procResult = New DAL.Framework.ProcResult With {.ProcName = "usp_DeleteClientInvoiceQuery", .RootName = "ClientInvoiceQuery", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.DELETE}

        If GALROREN.Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If
        'standard area check security
        If WebUID.HasValue Then

          Dim res As Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.[Get](WebUID)
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          userName = res.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

          res = GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(839, res.Data.Rows(0).Field(Of Int32)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(res.Data) Then
            procResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

          res = GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.[Get](ClientID, WebUID, True, False)
          If Not res.Success Then
            procResult.Finalise(userName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(res.Data) Then
            procResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

        End If

        ' The hourglass appears only after security passes. The outer Finally still hides it on
        ' every return.
        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim cnn As New DAL.Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim cacheTicks As Long = Date.Now.Ticks

        Try

          ' A failed open becomes a general Exception and is reported through the fourth Finalise
          ' argument.
          If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cnn.ConnectionError)
          End If

          cmd = New SqlClient.SqlCommand
          cmd.Connection = cnn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_DeleteClientInvoiceQuery)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Nothing is read back after the delete, so success depends only on the call not
          ' throwing.
          cmd.ExecuteNonQuery()

          ' Records the web cache expiry only outside web mode, as Save does with its own value.
          If Not GALROREN.Common.Helpers.APSV.IsWeb() Then
            GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22181)
          End If

          procResult.Finalise(userName, cacheTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException

          procResult.Finalise(userName, cacheTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          procResult.Finalise(userName, cacheTicks, Nothing, ex, Nothing, False)

        Finally

          ' Delete-related caches are expired in Finally, so this happens even when the delete
          ' threw.
          CacheExpiry.ExpireDeleteRelatedCache()

          If cnn IsNot Nothing Then
            cnn.CloseConn()
          End If
          cnn.Dispose()

        End Try

        ' Returned already finalised with success, a SqlException or a general exception.
        Return procResult

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function


  End Class

End Namespace
