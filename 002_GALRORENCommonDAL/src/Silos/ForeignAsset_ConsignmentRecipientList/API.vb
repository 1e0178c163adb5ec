Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.ForeignAsset_ConsignmentRecipientList

  ''' <summary>
  ''' Each instance holds its own cache list, shared only between calls on that instance.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ForeignAsset_ConsignmentRecipientList"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this id, ids being DateTime.Now.Ticks.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a filtered copy; a failed load returns the unfiltered item with Success False.
    ''' </summary>
    Public Function [Get](Optional ConsignmentClientID As Integer? = Nothing, Optional IsExternal As Boolean = False) As CacheItem

      Dim item As New CacheItem(ConsignmentClientID, IsExternal)
      item.ProcName = "usp_GetForeignAsset_ConsignmentRecipientList"
      item.RootName = "ForeignAsset_ConsignmentRecipientList"
      item.RootDisplayName = "ForeignAsset_ConsignmentRecipientList"

      Dim errMsg As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now
      Try

        'Clear the cache of any expired items*********

        For i As Integer = 1 To CacheItemList.Count
          Dim discard As CacheItem = Nothing
          If CacheItemList.TryTake(discard) AndAlso discard.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(discard)
        Next

        'Get any currently cached items that match our criteria**************

        For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

          ' A truncated item needs an exact match on both values. A complete item still needs
          ' ExactMatch on the client id, because ApplyLinq does not filter on it. IsExternal
          ' cached False matches either request, and cached True only True.
          If cachedItem.IsMaxRows Then
            If ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso ExactMatch(cachedItem.IsExternal, IsExternal) Then
              item = cachedItem
              Exit For
            End If
          ElseIf (ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID)) AndAlso
              (Not cachedItem.IsExternal OrElse (cachedItem.IsExternal = IsExternal)) Then
            item = cachedItem
            Exit For

          End If
        Next

        ' Still Nothing only when no cached item matched.
        If item.MasterData Is Nothing Then

          'Nothing cached matched our criteria so get what we need from the data layer*************************

          item.CacheItemID = DateTime.Now.Ticks
          ' All three settings use the same id, 20431.
          item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForeignAsset_ConsignmentRecipientList)
          item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForeignAsset_ConsignmentRecipientList)
          item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForeignAsset_ConsignmentRecipientList)

          Dim dbConn As New Framework.Connection

          Dim comm As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim totalStart As Long = DateTime.Now.Ticks

          'Set the parameters for the stored procedure **************************

          item.Parameters = item.SQLParameters

          Try

            ' Shown only on a load, but hidden on every call by the outer Finally.
            APSV.ShowDALHourGlass?.Invoke()

            'Open a connection to sql server*****************

            If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              ' Turns a failed open into an exception for the generic Finalise branch.
              Throw New Exception(dbConn.ConnectionError)
            End If

            comm = New SqlCommand With {
                  .Connection = dbConn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = item.QueryTimeout,
                  .CommandText = item.ProcName
                }

            ' Fresh SqlParameter objects, since a parameter already held by another collection
            ' cannot be added.
            comm.Parameters.AddRange(item.SQLParameters.ToArray)
            da.SelectCommand = comm

            dt.BeginLoadData() 'Turns off notifications, index maintenance, and constraints while loading data
            ' The connection is already open, so Fill leaves it open until CloseConn in Finally.
            da.Fill(dt) 'open connection, execute the stored proc, and close connection
            dt.EndLoadData()

            ' A Nothing MaxRows never truncates. For example, 50 rows with MaxRows 20 keep the
            ' first 20 and set IsMaxRows. MaxRows 0 with any rows makes CopyToDataTable throw into
            ' the generic catch.
            If dt.Rows.Count > item.MaxRows Then
              item.IsMaxRows = True
              dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
            End If

            item.MasterData = dt
            CacheItemList.Add(item)

            item.Finalise(errMsg, totalStart)

          Catch ex As SqlException
            item.Finalise(errMsg, totalStart, sqlexception:=ex)
          Catch ex As Exception
            item.Finalise(errMsg, totalStart, exception:=ex)
          Finally
            dbConn?.CloseConn()
            dbConn.Dispose()
            da.Dispose()
          End Try

          ' Callers must check Success; a failure skips the handler and the filtering.
          If item.Success = False Then
            Return item
          End If

        End If

        If item.IsMaxRows = True Then
          ' Raised on cache hits too, whenever the served item was truncated.
          APSV.HandleDALIsMaxRows?.Invoke(item)
        End If

        ' Only IsExternal is filtered. The client id of the result is the cached item's, which
        ' passed ExactMatch above.
        Return item.ApplyLinq(IsExternal)

      Finally

        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ConsignmentClientID As Integer?
    Public Property IsExternal As Boolean

    ''' <summary>
    ''' ConsignmentClientID may be Nothing and is passed as the Int parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get

        'Normally you would put the parameters for the stored procedure in here.
        'In the cache, this is what makes it unique from those of a different parameter value.

        Return New List(Of SqlClient.SqlParameter) From {
              GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
              GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsExternal", SqlDbType.Bit, ParameterDirection.Input, IsExternal)
            }

      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get

        'Normally the LinqParameters should be the same as the SqlParameters

        Dim list As New List(Of SqlClient.SqlParameter)

        list.AddRange(SQLParameters)
        Return list

      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ConsignmentClientID As Integer?, IsExternal As Boolean)
      Me.ConsignmentClientID = ConsignmentClientID
      Me.IsExternal = IsExternal
    End Sub

    ''' <summary>
    ''' Builds a new item from this one's rows, so the cached item and its table stay unchanged.
    ''' </summary>
    Public Function ApplyLinq(IsExternal As Boolean) As CacheItem

      'We return a new CacheItem so that different ApplyLinqs made on a single DTO do not affect each other
      'The MasterData is cloned when there is no Linq to apply so that any modification of the returned DataTable does not affect the cached DataTable.

      Dim itemToReturn As New CacheItem(ConsignmentClientID, Me.IsExternal)
      ' The returned item carries the requested IsExternal but the cached client id.
      itemToReturn.IsExternal = IsExternal
      itemToReturn.CacheItemID = CacheItemID
      itemToReturn.CacheExpiryMins = CacheExpiryMins
      itemToReturn.ExpiryDateTime = ExpiryDateTime
      itemToReturn.ProcName = ProcName
      itemToReturn.RootName = RootName
      itemToReturn.RootDisplayName = RootDisplayName
      itemToReturn.IsMaxRows = IsMaxRows

      ' There are two entries here, so the filter branch always runs, though it uses only
      ' IsExternal.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim query As IEnumerable(Of DataRow)

        Try
          ' IsExternal False keeps every row, and True keeps rows whose ISEXTERNAL is True. The
          ' query runs here (ToList), so row.Field runs inside this Try, not at Count and CopyToDataTable.
          query = (From row In MasterData.AsEnumerable
                  Where (Not itemToReturn.IsExternal OrElse (itemToReturn.IsExternal AndAlso row.Field(Of Boolean)(Fields.ISEXTERNAL)))
                  Select row).ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ForeignAsset_ConsignmentRecipientList", ex)
        End Try

        ' An empty sequence would make CopyToDataTable throw, hence the schema-only Clone.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          ' If we need to convert the IEnumerable to a DataTable, use CopyToDataTable.
          ' Note that this requires a reference to System.Data.DataSetExtensions.
          itemToReturn.MasterData = query.CopyToDataTable
        Else
          'Even if query has no results we stil want to have a datatable with the same columns and datatypes as the cache, so that the client can bind a grid to it etc.
          itemToReturn.MasterData = MasterData.Clone
        End If
      Else
        ' Copy takes schema and rows, detached from the cached table.
        itemToReturn.MasterData = MasterData.Copy
      End If

      Return itemToReturn

    End Function

  End Class

End Namespace
