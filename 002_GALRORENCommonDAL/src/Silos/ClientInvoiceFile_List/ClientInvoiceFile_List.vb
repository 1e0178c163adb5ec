' Returns the files attached to a client invoice from a stored procedure. It caches unfiltered
' results per ClientInvoiceID and applies per-user client security on each call. Get first
' validates the web user when one is required or given, then clears expired entries. It then
' either reuses a cached entry for the same invoice or runs the procedure and caches its
' row-limited result. ApplyLinq hands back a new CacheItem rather than the cached one: without a
' WebUID it carries a full copy of the table, and with one it keeps only the rows whose client the
' user may see.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceFile_List


  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEFILEID As String = "CLIENTINVOICEFILEID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public FILEREFID As String = "FILEREFID"
    Public FILEREFNAME As String = "FILEREFNAME"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  End Module

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceFile_List"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Exactly one entry with the ID gives True; duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
      ' Give all create and return
      Dim item As New CacheItem(ClientInvoiceID) With {
    .ProcName = "usp_GetClientInvoiceFile_List",
    .RootName = "ClientInvoiceFile_List",
    .RootDisplayName = "ClientInvoiceFile_List"
    }
      Dim CallingUser As String = Nothing


      ' timestamp last activity
      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' Do any critical error checking and return nothing
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then
          item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return item
        End If
        If WebUID.HasValue Then
          ' The first row's composite user name becomes CallingUser, which is passed to every
          ' Finalise below. A failed lookup returns with the lookup's extended error message and
          ' no query.
          Dim userItem As Framework.CacheItem = APSV.DataLayer.DBUser.Get(WebUID)
          If Not userItem.Success Then
            item.Finalise(CallingUser, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return item
          End If
          CallingUser = userItem.Data.Rows(0).Field(Of String)(DBUser.Fields.COMPOSITEUSERNAME)
        End If

        ' Do cache checking
        '1) Remove expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        '2) Check for existing item in cache
        For Each cachedItem As CacheItem In (From x As CacheItem In CacheItemList Order By x.ExpiryDateTime Descending)
          If cachedItem.IsMaxRows Then
            ' MAX ROWS in the cache match only on params
            If ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
              item = cachedItem
              Exit For
            End If
          Else
            ' Non-max row match on params and MAX ROWS not applicable
            If ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
              item = cachedItem
              Exit For
            End If
          End If
        Next

        ' 3) Have we got a cached item?
        If item.MasterData Is Nothing Then
          'No Cached Item, so execute stored proc and create CacheItem

          ' set up in case of sql exception, and get timestamp
          item.CacheItemID = Date.Now.Ticks

          ' Execute stored proc
          item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(22192)
          ' Timeout, lifetime and row limit are looked up under one key for this procedure.
          item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(22192)
          item.MaxRows = APSV.DataLayer.GetMaxRows(22192)
          Dim conn As New Framework.Connection
          Dim SQLComm As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim MasterDataTable As New DataTable
          Dim sw As Long = Date.Now.Ticks
          item.Parameters = item.SQLParameters
          Try
            ' Open DB connetion
            APSV.ShowDALHourGlass?.Invoke
            ' A failed open becomes an exception so that Finalise records the connection error.
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            ' Create command
            SQLComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

            ' Add parameter values
            SQLComm.Parameters.AddRange(item.SQLParameters.ToArray())
            adapter.SelectCommand = SQLComm

            ' Execute sproc
            MasterDataTable.BeginLoadData()
            adapter.Fill(MasterDataTable)
            MasterDataTable.EndLoadData()
            ' Has the result set got more than max rows
            Dim ResultSetCount = MasterDataTable.Rows.Count
            ' With MaxRows 200 and 250 rows returned, IsMaxRows becomes True and 200 rows are
            ' kept.
            If ResultSetCount > item.MaxRows Then
              item.IsMaxRows = True
              MasterDataTable = MasterDataTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable()
            End If

            ' Set data into fresh cache item
            item.MasterData = MasterDataTable

            ' Add to cache 
            CacheItemList.Add(item)
            item.Finalise(CallingUser, sw, Nothing, Nothing, Nothing, False)
          Catch sex As SqlException
            item.Finalise(CallingUser, sw, Nothing, Nothing, sex, False)
          Catch ex As Exception
            item.Finalise(CallingUser, sw, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' If not success then return
          If Not item.Success Then Return item
        End If

        ' Fire @HandleDALIsMaxRows() if required
        If item.IsMaxRows Then
          ' The handler receives the unfiltered cached item, before ApplyLinq filters it for the
          ' user.
          APSV.HandleDALIsMaxRows?.Invoke(item)
        End If

        ' Return cache as probably filtered by what was asked for
        Return item.ApplyLinq(WebUID)
      Finally
        ' Runs on every exit, including the early returns and cache hits.
        APSV.HideDALHourGlass?.Invoke
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class
  Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property ClientInvoiceID As Integer?

    ''' <summary>
    ''' Fresh SqlParameter objects on each read keep any one parameter from being attached to more
    ''' than one command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter) From {
          CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
        }
        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub
    Public Sub New(ClientInvoiceID As Integer?)
      MyBase.New
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub

    'ApplyLinq
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      ' Copies identity, expiry and naming fields onto a new item, so the cached entry and its
      ' table are never handed to callers.
      Dim returnitem As New CacheItem(ClientInvoiceID) With {
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
        }
      Dim ValidClientIDs As New List(Of Integer?)
      ' The allowed client IDs are the distinct CLIENTID values of the user's row security data.
      If WebUID.HasValue Then ValidClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      If WebUID.HasValue Then
        Dim filteredrows As IEnumerable(Of DataRow)
        Try
          ' Rows with no CLIENTID are kept, and others only if their client is allowed. For
          ' example, allowed IDs {3, 7} and rows with CLIENTID 3, 5 and null keep the 3 row and
          ' the null row.
          filteredrows = (From row As DataRow In MasterData Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, ValidClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
            Select row).ToList()
        Catch ex As Exception
          ' Any filtering failure is wrapped with the silo name, keeping the original as the inner
          ' exception.
          Throw New Exception($"Linq filtering exception for ClientInvoiceFile_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows survive, an empty clone
        ' with the same columns is returned instead.
        If Not filteredrows Is Nothing AndAlso filteredrows.Count > 0 Then
          returnitem.MasterData = filteredrows.CopyToDataTable
        Else
          returnitem.MasterData = MasterData.Clone
        End If
      Else
        ' With no WebUID no security filter applies, and a full copy still keeps callers from
        ' changing the cached table.
        returnitem.MasterData = MasterData.Copy
      End If

      Return returnitem
    End Function

  End Class

End Namespace
