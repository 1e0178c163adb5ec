Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos

Namespace Silos.FileSubType

  Public Module Fields
    Public FILESUBTYPEID As String = "FILESUBTYPEID"
    Public HASFILENAME As String = "HASFILENAME"
  End Module

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache and Locking Fields and Properties"

    ''' <summary>
    ''' Collection of cache items held as a property to avoid re-calls to db
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' static name of class used when storing cache item list into cache as an item for use from the cache
    ''' </summary>
    Friend Property CacheName As String = "FileSubType"

    ''' <summary>
    ''' Simple check to see if cache item exists in cache list
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' This is True only when exactly one cached item has the id; none or duplicates give
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' WebUID is used only to check and name the user; it is not part of the cache key. Items
    ''' cached for one web user are returned to another with the same FileSubTypeID.
    ''' </summary>
    Public Shadows Function [Get](Optional FileSubTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem


      Dim vCacheItem As New CacheItem(FileSubTypeID)

      vCacheItem.ProcName = "usp_GetFileSubType"
      vCacheItem.RootName = "FileSubType"
      vCacheItem.RootDisplayName = "FileSubType"

      Dim strUser As String = Nothing

      'attemp to get last object from cache which matches
      'defined primary keys, else return nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try

        'If not loading user defs, and a user is logged in, filter to Webuser's data
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then
          vCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return vCacheItem
        End If

        If WebUID.HasValue Then
          ' This outer Try has no Catch, so an exception from the user lookup reaches the caller
          ' after HideDALHourGlass runs.
          Dim dbuUser = APSV.DataLayer.DBUser.Get(WebUID)

          If Not dbuUser.Success Then
            Call vCacheItem.Finalise(strUser, Nothing, dbuUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return vCacheItem
          Else
            ' Only the first row is read, so a successful lookup must return at least one row.
            ' strUser is then passed to every Finalise call below.
            strUser = dbuUser.Data.Rows(0).Field(Of String)(DBUser.Fields.COMPOSITEUSERNAME)
          End If

        End If

#Region "Cache Eviction"

        'evict items where expiry date has expired
        For i As Integer = 1 To CacheItemList.Count
          Dim cacheitem As CacheItem = Nothing
          If CacheItemList.TryTake(cacheitem) AndAlso cacheitem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cacheitem)
        Next

#End Region

#Region "Return Cache Item"

        'return item
        For Each cacheitem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' Both branches match on FileSubTypeID alone, so truncated and full items are reused the
          ' same way, newest expiry first.
          If cacheitem.IsMaxRows Then

            If GeneralHelpers.ExactMatch(cacheitem.FileSubTypeID, FileSubTypeID) Then
              vCacheItem = cacheitem
              Exit For
            End If

          Else

            If Not GeneralHelpers.ExactMatch(cacheitem.FileSubTypeID, FileSubTypeID) Then
              Continue For
            End If

            vCacheItem = cacheitem
            Exit For

          End If

        Next

#End Region

        'is the current request already in the cache
        If vCacheItem.MasterData Is Nothing Then

          'No....obviously need to hit the database to populate the cache

          vCacheItem.CacheItemID = Date.Now.Ticks
          ' One key feeds all three lookups, so the timeout, expiry and row limit come from the
          ' same setting.
          vCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(19828)
          vCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(19828)
          vCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(19828)

          Dim Connection As New Framework.Connection

          Dim SQLCmd As SqlCommand
          Dim SQLDataAdaptor As New SqlDataAdapter
          Dim vDataTable As New DataTable
          Dim NowTicks As Long = Date.Now.Ticks

          'add the input parameter
          vCacheItem.Parameters = vCacheItem.SQLParameters

          Try

            Call APSV.ShowDALHourGlass?.Invoke

            'open DB connection
            If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' A connection failure is reported through the general Catch, not the SqlException
              ' one.
              Throw New Exception(Connection.ConnectionError)
            End If

            SQLCmd = New SqlCommand
            SQLCmd.Connection = Connection.Conn
            SQLCmd.CommandType = CommandType.StoredProcedure
            SQLCmd.CommandTimeout = vCacheItem.QueryTimeout
            ' The parameters added next are new objects, separate from those stored in Parameters,
            ' because a SqlParameter can belong to only one collection.
            SQLCmd.CommandText = vCacheItem.ProcName

            'set the parameter values
            SQLCmd.Parameters.AddRange(vCacheItem.SQLParameters.ToArray)
            SQLDataAdaptor.SelectCommand = SQLCmd

            ' Constraints and index upkeep are suspended during Fill; EndLoadData can throw if the
            ' loaded rows break a constraint.
            vDataTable.BeginLoadData()
            SQLDataAdaptor.Fill(vDataTable)
            vDataTable.EndLoadData()

            ' With 1,200 rows and a MaxRows of 1,000, the first 1,000 are kept and IsMaxRows is
            ' set. A MaxRows of Nothing makes the comparison Nothing, which If treats as False.
            If vDataTable.Rows.Count > vCacheItem.MaxRows Then

              vCacheItem.IsMaxRows = True
              vDataTable = vDataTable.AsEnumerable.Take(vCacheItem.MaxRows.Value).CopyToDataTable
            End If

            ' MasterData marks an item as loaded; the lookup treats Nothing here as a miss.
            vCacheItem.MasterData = vDataTable

            'add the item to the cache list
            CacheItemList.Add(vCacheItem)
            'update the cache item record with execution statistics
            vCacheItem.Finalise(strUser, NowTicks, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlClient.SqlException

            'update the cache item record with execution statistics
            vCacheItem.Finalise(strUser, NowTicks, Nothing, Nothing, sqlex, False)

          Catch ex As Exception

            'update the cache item record with execution statistics
            vCacheItem.Finalise(strUser, NowTicks, Nothing, ex, Nothing, False)

          Finally

            'close the database connection
            If Connection IsNot Nothing Then
              Connection.CloseConn()
            End If

            Connection.Dispose()

            SQLDataAdaptor.Dispose()

          End Try

          'was there a sql error on the call to the usp
          If Not vCacheItem.Success Then
            Return vCacheItem
          End If

        End If

        'Generic call to handle maxrows into an [APSIdentityTable] - which needs to have an HTTPContext
        If vCacheItem.IsMaxRows Then
          ' This runs on cache hits too, so each hit on a truncated item calls the handler again.
          Call APSV.HandleDALIsMaxRows?.Invoke(vCacheItem)
        End If

        Return vCacheItem

      Finally
        ' This runs on every return, including the early web and user-lookup exits where
        ' ShowDALHourGlass was never invoked.
        Call APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

  End Class

  Public Class CacheItem

    Inherits Framework.CacheItem

#Region "Constructors"

    Public Sub New()

      MyBase.New()

    End Sub

    Public Sub New(FileSubTypeID As Integer?)

      Me.FileSubTypeID = FileSubTypeID

    End Sub

#End Region

    Public Property FileSubTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        'create the input parameter array list 
        Dim [ParamArray] As New List(Of SqlParameter)

        [ParamArray].Add(ParameterHelper.CreateParameter("FileSubTypeID", SqlDbType.Int, ParameterDirection.Input, FileSubTypeID))

        Return [ParamArray]
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        'create the input parameter array list 
        Dim [ParamArray] As New List(Of SqlParameter)
        [ParamArray].AddRange(SQLParameters)
        Return [ParamArray]
      End Get
    End Property

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
