' Looks up the originator and recipient rows for a sales order, caching each result set in memory
' per API instance and calling the stored procedure only on a cache miss. Get first drops expired
' entries, then searches the remaining entries by SalesOrderID, and only if nothing matched does
' it query the database and add the new item to the cache. It raises the shared APSV hourglass and
' max-rows callbacks around the work. CacheItem supplies the procedure parameters from its
' SalesOrderID, and Fields holds the result column names.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_OriginatorRecipientList

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' In-memory cache shared by every Get call on this instance; the blocking collection allows
    ''' concurrent take and add.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_OriginatorRecipientList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so two entries sharing an ID also give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

      ' Starts as an empty item for the requested ID; it stays the result unless a cache hit
      ' replaces it.
      Dim resultItem As New CacheItem(SalesOrderID)
      resultItem.ProcName = "usp_GetSalesOrder_OriginatorRecipientList"
      resultItem.RootName = "SalesOrder_OriginatorRecipientList"
      resultItem.RootDisplayName = "SalesOrder_OriginatorRecipientList"

      Dim user As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try

        '******************
        '* remove expired items
        '******************
        ' Expired items are removed before the lookup, so an expired entry is never returned.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        '******************
        '* return from the cache
        '******************
        For Each item In CacheItemList.OrderByDescending(Function(outitem) outitem.ExpiryDateTime)
          ' Entries are checked newest expiry first, so when several match the most recently
          ' cached one is returned.
          If item.IsMaxRows = True Then
            If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
              resultItem = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
              resultItem = item
              Exit For
            End If
          End If
        Next

        '******************
        '*get from the database
        '******************
        If resultItem.MasterData Is Nothing Then

          ' Only a cache miss gets here, since a cached item always has MasterData; the tick count
          ' gives each fetch a distinct CacheItemID.
          resultItem.CacheItemID = Date.Now.Ticks
          resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_OriginatorRecipientList)
          resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_OriginatorRecipientList)

          resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_OriginatorRecipientList)

          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim DS As New DataTable

          Dim startTick As Long = DateTime.Now.Ticks

          ' SQLParameters builds new parameter objects on every read, so the list stored here and
          ' the one added to the command are separate instances.
          resultItem.Parameters = resultItem.SQLParameters

          Try
            Call APSV.ShowDALHourGlass?.Invoke

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = resultItem.QueryTimeout,
              .CommandText = resultItem.ProcName
            }
            cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

            With da
              .SelectCommand = cmd
              DS.BeginLoadData()
              .Fill(DS)
              DS.EndLoadData()
              ' A count equal to MaxRows is not flagged; with MaxRows 500 and 620 rows returned,
              ' IsMaxRows is set and only the first 500 rows are kept.
              If DS.Rows.Count > resultItem.MaxRows Then
                resultItem.IsMaxRows = True
                DS = DS.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
              End If
              resultItem.MasterData = DS
              CacheItemList.Add(resultItem) 'note that we cache what we got back - so that any parameters set at a root level before the original execution are not required for subsequent return from cache.
            End With

            resultItem.Finalise(user, startTick)

          Catch ex As SqlClient.SqlException
            ' SQL errors go to Finalise in a separate argument from other errors, so the result
            ' can tell the two kinds apart.
            resultItem.Finalise(user, startTick, , , ex)
          Catch ex As Exception
            resultItem.Finalise(user, startTick, , ex)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed fetch returns before the max-rows callback, and the outer Finally still hides
          ' the hourglass; since Fill failed, the item was never added to the cache.
          If resultItem.Success = False Then Return resultItem

        End If

        ' Runs for cached results as well as fresh ones, so a truncated result triggers the
        ' callback every time it is returned.
        If resultItem.IsMaxRows Then Call APSV.HandleDALIsMaxRows?.Invoke(resultItem)

      Finally
        Call APSV.HideDALHourGlass?.Invoke
      End Try

      Return resultItem

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SalesOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {
                   Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
               }
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the current SQL parameters, so callers can add entries to it
    ''' without touching SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim newParams As New List(Of SqlClient.SqlParameter)
        newParams.AddRange(SQLParameters)
        Return newParams
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(SalesOrderID As Integer?)
      MyBase.New()
      Me.SalesOrderID = SalesOrderID
    End Sub

  End Class

  ''' <summary>
  ''' Column names of the returned rows, for reading fields from MasterData.
  ''' </summary>
  Public Module Fields
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISCC As String = "ISCC"
    Public SALESORDERID As String = "SALESORDERID"
  End Module
End Namespace
