Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_ConveyorList

  Public Module Fields
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DELIVERYPALLETSTOCKLOCATIONNAME As String = "DELIVERYPALLETSTOCKLOCATIONNAME"
    Public ISCURRENTUSER As String = "ISCURRENTUSER"
    Public ISRECENT As String = "ISRECENT"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public MOVEMENTID As String = "MOVEMENTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
    Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
  End Module

  ''' <summary>
  ''' Each API object keeps its own CacheItemList, so cached items are shared only between calls on
  ''' the same instance.
  ''' </summary>
  Public Class API

    ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Cache and Locking Fields and Properties"

    ''' <summary>
    ''' Collection of cache items held as a property to avoid re-calls to db
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' static name of class used when storing cache item list into cache as an item for use from the cache
    ''' </summary>
    Friend Property CacheName As String = "Movement_ConveyorList"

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

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitted flags default to False, because Nothing for a Boolean is False. A call with no
    ''' arguments therefore matches items cached for False, False and no SalesOrderID.
    ''' </summary>
    Public Shadows Function [Get](Optional IsCurrentUser As Boolean = Nothing, Optional IsRecent As Boolean = Nothing, Optional SalesOrderID As Integer? = Nothing) As Silos.Movement_ConveyorList.CacheItem

      ' The key values are held on this new item. On a cache hit it is replaced by the cached
      ' object, so every caller with the same keys gets the same shared instance.
      Dim vCacheItem As New Silos.Movement_ConveyorList.CacheItem(IsCurrentUser, IsRecent, SalesOrderID)

      vCacheItem.ProcName = "usp_GetMovement_ConveyorList"
      vCacheItem.RootName = "Movement_ConveyorList"
      vCacheItem.RootDisplayName = "Movement_ConveyorList"

      Dim strUser As String = Nothing

      'attemp to get last object from cache which matches
      'defined primary keys, else return nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try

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

          ' Truncated items are reused as well; both branches need all three keys to match.
          If cacheitem.IsMaxRows Then

            If GeneralHelpers.ExactMatch(cacheitem.IsCurrentUser, New Boolean?(IsCurrentUser)) AndAlso
                GeneralHelpers.ExactMatch(cacheitem.IsRecent, New Boolean?(IsRecent)) AndAlso
                GeneralHelpers.ExactMatch(cacheitem.SalesOrderID, SalesOrderID) Then
              vCacheItem = cacheitem
              Exit For
            End If

          Else

            If Not cacheitem.IsCurrentUser = IsCurrentUser Then
              Continue For
            End If

            If Not cacheitem.IsRecent = IsRecent Then
              Continue For
            End If

            If Not GeneralHelpers.ExactMatch(cacheitem.SalesOrderID, SalesOrderID) Then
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
          vCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(20766)
          vCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(20766)
          vCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(20766)

          Dim Connection As New Framework.Connection

          Dim SQLCmd As SqlCommand
          Dim SQLDataAdaptor As New SqlDataAdapter
          Dim vDataTable As New DataTable
          ' Taken before the connection is opened, and handed to Finalise in every outcome.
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
            ' SQLParameters builds new parameter objects on every read, so the command gets its
            ' own set, apart from the ones stored in Parameters. A SqlParameter can belong to only
            ' one parameter collection.
            SQLCmd.CommandText = vCacheItem.ProcName

            'set the parameter values
            SQLCmd.Parameters.AddRange(vCacheItem.SQLParameters.ToArray)
            SQLDataAdaptor.SelectCommand = SQLCmd

            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill.
            ' EndLoadData restores them and can throw if the loaded rows break a constraint.
            vDataTable.BeginLoadData()
            SQLDataAdaptor.Fill(vDataTable)
            vDataTable.EndLoadData()

            ' With 1,200 rows and a MaxRows of 1,000, the first 1,000 rows are kept and IsMaxRows
            ' is set. When MaxRows is Nothing the comparison yields Nothing, which If treats as
            ' False, so no rows are cut.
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
            ' A failed load returns before the max-rows handler runs.
            Return vCacheItem
          End If

        End If

        'Generic call to handle maxrows into an [APSIdentityTable] - which needs to have an HTTPContext
        If vCacheItem.IsMaxRows Then
          ' This also runs on cache hits, so each hit on a truncated item calls the handler again.
          Call APSV.HandleDALIsMaxRows?.Invoke(vCacheItem)
        End If

        Return vCacheItem

      Finally
        ' This runs on every return, including cache hits where ShowDALHourGlass was never
        ' invoked. ?.Invoke does nothing when no handler is set.
        Call APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

  End Class

  Public Class CacheItem

    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Constructors"

    Public Sub New()

      MyBase.New()

    End Sub

    Public Sub New(IsCurrentUser As Boolean, IsRecent As Boolean, SalesOrderID As Integer?)

      Me.IsCurrentUser = IsCurrentUser
      Me.IsRecent = IsRecent
      Me.SalesOrderID = SalesOrderID

    End Sub

#End Region

    Public Property IsCurrentUser As Boolean
    Public Property IsRecent As Boolean
    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Builds a new list of new parameters on each read, in the key order IsCurrentUser, IsRecent,
    ''' SalesOrderID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        'create the input parameter array list 
        Dim [ParamArray] As New List(Of SqlParameter)

        [ParamArray].Add(ParameterHelper.CreateParameter("IsCurrentUser", SqlDbType.Bit, ParameterDirection.Input, IsCurrentUser))
        [ParamArray].Add(ParameterHelper.CreateParameter("IsRecent", SqlDbType.Bit, ParameterDirection.Input, IsRecent))
        [ParamArray].Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

        Return [ParamArray]
      End Get
    End Property

    ''' <summary>
    ''' A separate list over a fresh set from SQLParameters, so changes to it do not reach other
    ''' readers.
    ''' </summary>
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
