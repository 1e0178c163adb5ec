' Reads, saves and deletes client invoice group records through stored procedures, and keeps
' earlier result sets in a shared in-memory list. Get first drops expired items from that list. It
' then reuses a cached item whose filters fit the request, or else runs the query, caps the rows
' and adds the new item, before narrowing the result through ApplyLinq. Save and Delete run their
' procedures on a new connection and report the outcome through Finalise on a ProcResult. Both
' expire related caches in their Finally blocks. Every public call stamps
' APSV.LastActivityDateTime and hides the hourglass callback when it ends.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.ClientInvoiceGroup

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A BlockingCollection lets the expiry sweep in Get take items out and add them back while the
    ''' list stays shared. Get adds new items only after Fill returns without throwing.
    ''' </summary>
    Dim _CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
      Get
        Return _CacheItemList
      End Get
      Set(ByVal value As BlockingCollection(Of CacheItem))
        _CacheItemList = value
      End Set
    End Property

    Dim _CacheName As String = "ClientInvoiceGroup"
    Friend Property CacheName() As String
      Get
        Return _CacheName
      End Get
      Set(ByVal value As String)
        _CacheName = value
      End Set
    End Property

    ''' <summary>
    ''' Returns True only when exactly one cached item has this ID, so both zero matches and
    ''' duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitting IsActive passes False, because Nothing for a Boolean is its default value.
    ''' </summary>
    Public Function [Get](
      Optional ClientID As Integer? = Nothing,
        Optional IsActive As Boolean = Nothing) As CacheItem

      ' cw starts as a fresh item that carries the requested filters. A MasterData of Nothing
      ' later marks a cache miss.
      Dim cw As New CacheItem(ClientID, IsActive)
      cw.ProcName = "usp_GetClientInvoiceGroup"
      cw.RootName = "ClientInvoiceGroup"
      cw.RootDisplayName = "ClientInvoiceGroup"
      Dim Key As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        '++ Remove expired parents
        For i As Integer = 1 To CacheItemList.Count
          Dim P As CacheItem = Nothing
          If CacheItemList.TryTake(P) AndAlso P.ExpiryDateTime > Date.Now Then CacheItemList.Add(P)
        Next

        '++ Get cached item
        For Each P As CacheItem In _
          CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A capped item holds only part of its data, so it is reused only when both filters
          ' match exactly. A broader capped set could lack rows the caller needs.
          If P.IsMaxRows Then
            If ExactMatch(P.ClientID, ClientID) AndAlso ExactMatch(P.IsActive, IsActive) Then
              cw = P
              Exit For
            Else
              Continue For
            End If
          End If

          ' An item fetched with ClientID Nothing is never skipped here, so it can serve any
          ' requested client and ApplyLinq narrows it later. An item fetched for one client stays
          ' only if ExactMatch accepts the requested ClientID.
          If Not P.ClientID Is Nothing _
            AndAlso Not ExactMatch(P.ClientID, ClientID) Then Continue For
          ' An item fetched with IsActive True is skipped unless the request is also True. An item
          ' fetched with False passes this check for any request.
          If P.IsActive AndAlso Not P.IsActive = IsActive Then Continue For

          cw = P
          Exit For
        Next

        If cw.MasterData Is Nothing Then
          ' The tick count becomes the ID that CacheExists looks up.
          cw.CacheItemID = Date.Now.Ticks
          ' The timeout, the cache lifetime and the row cap are all read from DataLayer settings
          ' keyed by this procedure.
          cw.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetClientInvoiceGroup)
          cw.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetClientInvoiceGroup)
          cw.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetClientInvoiceGroup)

          Dim dbcn As Connection = New Connection, sc As SqlCommand, sa As New SqlDataAdapter, dt As New DataTable
          Dim exId As Long = Date.Now.Ticks
          cw.Parameters = cw.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke
            ' A failed open becomes an exception, so it flows into the general Catch and Finalise
            ' and the command never runs on a closed connection.
            If Not dbcn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbcn.ConnectionError)

            sc = New SqlCommand With {.Connection = dbcn.Conn, .CommandType = CommandType.StoredProcedure,
    .CommandTimeout = cw.QueryTimeout, .CommandText = cw.ProcName}
            sc.Parameters.AddRange(cw.SQLParameters.ToArray)
            sa.SelectCommand = sc

            ' BeginLoadData suspends notifications and constraint checks during Fill, and
            ' EndLoadData turns them back on.
            dt.BeginLoadData()
            sa.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
            ' first 500 rows are kept. Exactly 500 rows does not set the flag.
            If dt.Rows.Count > cw.MaxRows Then
              cw.IsMaxRows = True
              dt = dt.AsEnumerable().Take(cw.MaxRows).CopyToDataTable
            End If

            cw.MasterData = dt
            ' The item is cached before Finalise runs, so any exception thrown earlier leaves the
            ' list unchanged.
            CacheItemList.Add(cw)
            cw.Finalise(Key, exId, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' Finalise takes a SqlException in its fifth argument and any other exception in its
            ' fourth.
            cw.Finalise(Key, exId, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cw.Finalise(Key, exId, Nothing, ex, Nothing, False)
          Finally
            If Not dbcn Is Nothing Then dbcn.CloseConn()
            dbcn.Dispose()
            sa.Dispose()
          End Try

          ' On failure the item is returned unfiltered, and both the max-rows handler and
          ' ApplyLinq are skipped.
          If Not cw.Success Then Return cw
        End If

        ' This runs for freshly capped items and for reused capped items alike.
        If cw.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cw)

        ' A cached set can be broader than the request, for example covering all clients, so the
        ' filters are applied before returning.
        Return cw.ApplyLinq(ClientID, IsActive)
      Finally
        ' The hourglass is hidden even after the early return or a cache hit, where it was never
        ' shown.
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

    Public Function Save(
          ClientID As Integer?,
          ClientInvoiceGroupID As Integer?,
          ClientInvoiceGroupName As String,
          Description As String,
          IsActive As Boolean
        ) As ProcResult
      Dim ePar As New List(Of SqlParameter)
      Dim nr As ProcResult
      Dim Key As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        ePar.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        ' InputOutput lets the procedure write the ID back, and that value is read after the
        ' command executes.
        ePar.Add(CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceGroupID))
        ePar.Add(CreateParameter("ClientInvoiceGroupName", SqlDbType.VarChar, ParameterDirection.Input, ClientInvoiceGroupName))
        ePar.Add(CreateParameter("Description", SqlDbType.VarChar, ParameterDirection.Input, Description))
        ePar.Add(CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

        nr = New ProcResult() With {
           .ProcName = "usp_SaveClientInvoiceGroup",
           .RootName = "ClientInvoiceGroup",
           .Parameters = ePar,
           .ProcType = Enums.ProcType.SAVE
         }

        APSV.ShowDALHourGlass?.Invoke
        Dim dbcn As Connection = New Connection, sc As SqlCommand
        Dim exId As Long = Date.Now.Ticks

        Try

          If Not dbcn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbcn.ConnectionError)

          sc = New SqlCommand With {.Connection = dbcn.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveClientInvoiceGroup), .CommandText = nr.ProcName}
          sc.Parameters.AddRange(ePar.ToArray)
          sc.ExecuteNonQuery()

          ' A DBNull output counts as a failure, so nr is finalised with an exception instead of a
          ' ReturnValue.
          If sc.Parameters("@ClientInvoiceGroupID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ClientInvoiceGroupID")
          Else
            nr.ReturnValue = CType(sc.Parameters("@ClientInvoiceGroupID").Value, Integer?)
          End If

          ' Only non-web callers record a web cache expiry, and the number is passed as given.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21684)
          nr.Finalise(Key, exId, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          nr.Finalise(Key, exId, Nothing, Nothing, ex, False)
        Catch ex As Exception
          nr.Finalise(Key, exId, Nothing, ex, Nothing, False)
        Finally
          ' Because this runs in Finally, related caches expire even when the save fails.
          CacheExpiry.ExpireSaveRelatedCache()
          If Not dbcn Is Nothing Then dbcn.CloseConn()
          dbcn.Dispose()
        End Try

        Return nr
      Finally
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function  ' Save

    Public Function Delete(
                        ClientInvoiceGroupID As Integer?,
                        Optional ClientID As Integer? = Nothing
                      ) As ProcResult

      Dim ePar As New List(Of SqlParameter)
      Dim nr As ProcResult
      Dim Key As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try
        ePar.Add(CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID))
        nr = New ProcResult() With {
           .ProcName = "usp_DeleteClientInvoiceGroup",
           .RootName = "ClientInvoiceGroup",
           .Parameters = ePar,
           .ProcType = Enums.ProcType.DELETE
         }

        APSV.ShowDALHourGlass?.Invoke()
        Dim dbcn As Connection = New Connection, sc As SqlCommand
        Dim exId As Long = Date.Now.Ticks
        Try

          If Not dbcn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbcn.ConnectionError)

          sc = New SqlCommand With {.Connection = dbcn.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteClientInvoiceGroup), .CommandText = nr.ProcName}
          sc.Parameters.AddRange(ePar.ToArray)
          sc.ExecuteNonQuery()

          ' Only non-web callers record a web cache expiry, and the number is passed as given.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21681)
          nr.Finalise(Key, exId, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          nr.Finalise(Key, exId, Nothing, Nothing, ex, False)
        Catch ex As Exception
          nr.Finalise(Key, exId, Nothing, ex, Nothing, False)
        Finally
          ' Because this runs in Finally, related caches expire whether or not the delete
          ' succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()
          If Not dbcn Is Nothing Then dbcn.CloseConn()
          dbcn.Dispose()
        End Try
        Return nr
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function  ' Delete

  End Class

End Namespace
