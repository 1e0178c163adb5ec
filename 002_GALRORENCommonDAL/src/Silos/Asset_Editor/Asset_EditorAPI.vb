' Serves asset editor data from an in-memory cache keyed by AssetID, and runs the
' usp_GetAsset_Editor stored procedure when no unexpired match exists. API.Get first purges
' expired CacheItem entries, then searches the rest newest first. On a miss it opens a connection
' with the credentials given to the constructor, fills a DataTable, trims it to the configured row
' cap and stores the result. CacheItem carries the AssetID and turns it into the procedure's
' single parameter, while the Fields module holds column name strings. The cache list belongs to
' each API instance, so separate instances do not share entries.
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.Asset_Editor


  Public Class API

    ''' <summary>
    ''' Supplied once at construction and used for every connection Get opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Holds every cached result for this instance; Get drains and refills it on each call to drop
    ''' expired entries.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_Editor"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one item has this id, so both no match and duplicate ids give
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials


    End Sub

    Public Function [Get](Optional ByVal AssetID As Integer? = Nothing) As CacheItem
      ' Starts with no MasterData; if a cached item matches, it replaces this one, and MasterData
      ' being Nothing later decides whether the query runs.
      Dim ci As New CacheItem(AssetID)
      ci.ProcName = "usp_GetAsset_Editor"

      'standard cache settings
      ci.RootName = "Asset_Editor"
      ci.RootDisplayName = "Asset_Editor"

      Dim ConnectionError As String = Nothing

      ' Stamped on every call, whether it is served from the cache or from the database.
      APSV.LastActivityDateTime = Date.Now

      Try
        'remove expired items
        Dim kept As New List(Of CacheItem)
        Dim taken As CacheItem = Nothing
        ' Empties the collection and keeps only items expiring after now; for example, an item
        ' expiring at 10:05 is discarded by a call at 10:06.
        While CacheItemList.TryTake(taken)
          If taken.ExpiryDateTime > Date.Now Then kept.Add(taken)
        End While
        For Each item As CacheItem In kept
          CacheItemList.Add(item)
        Next

        'find the newest cache Item to match the params
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' Items are ordered by latest expiry, so the first match is the most recently cached
          ' one; both branches apply the same AssetID test.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
              ci = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
              ci = item
              Exit For
            End If
          End If

        Next

        'if the cache item does not exist then go get it and add it to the cacheItemList
        If ci.MasterData Is Nothing Then

          'establish additional cache settings
          ci.CacheItemID = Date.Now.Ticks 'used to identify a specific cache item saved in a collection of cache items that match the other params
          ' Timeout, expiry minutes and row cap are looked up for this procedure only on a cache
          ' miss, before the query runs.
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_Editor)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_Editor)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_Editor)

          Dim cn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          ' Start time in ticks, passed to Finalise so the query duration can be logged.
          Dim sw As Long = Date.Now.Ticks

          'add param values to query
          ci.Parameters = ci.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()

            'open the connection
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            End If

            'create the command
            cmd = New SqlClient.SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            ' SQLParameters builds new SqlParameter objects on each read, so these are separate
            ' from the list stored in ci.Parameters; a SqlParameter cannot sit in two parameter
            ' collections at once.
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
            da.SelectCommand = cmd

            'get the data
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            'if the row count got maxed out then control the volume of data stored in the cache
            If dt.Rows.Count > ci.MaxRows Then
              ' Set only when rows exceed the cap: with MaxRows 500, 620 rows set the flag and
              ' keep the first 500, but exactly 500 rows do not set it.
              ci.IsMaxRows = True

              ' Builds a new table from the leading rows in the order the procedure returned them.
              dt = dt.AsEnumerable.Take(CInt(ci.MaxRows)).CopyToDataTable
            End If

            'save the results to the cache data object
            ci.MasterData = dt

            'add the new cache item to the cache Item List
            CacheItemList.Add(ci)

            'update perf logger
            ci.Finalise(ConnectionError, sw)

          Catch e As SqlClient.SqlException

            'dont throw the error as it will be reported twice on the front end

            'log the cache Item with the error
            ci.Finalise(ConnectionError, sw, , , e)

          Catch ex As Exception

            'dont throw the error as it will be reported twice on the front end

            'log the cache Item with the error
            ci.Finalise(ConnectionError, sw, , ex)
          Finally

            'always close connection
            If cn IsNot Nothing Then
              cn.CloseConn()
            End If
            ' The connection is closed before it is disposed, and the adapter is released whether
            ' the fill worked or failed.
            cn.Dispose()
            da.Dispose()

          End Try

          ' A failed item was never added to CacheItemList, so the next call with the same AssetID
          ' queries again.
          If Not ci.Success Then
            Return ci 'error will be reported on the front end
          End If

        End If

        If ci.IsMaxRows Then
          ' Also runs for cache hits, so the handler fires each time a capped item is returned,
          ' not only when it is first loaded.
          APSV.HandleDALIsMaxRows?.Invoke(ci)
        End If

        Return ci
      Finally
        ' Runs on every exit, including cache hits and the early error return, even though the
        ' hourglass is only shown before a query.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry
    Public Sub New()

    End Sub
  End Class

  ''' <summary>
  ''' Adds the AssetID filter to the framework cache item; Get matches on it and sends it to the
  ''' procedure.
  ''' </summary>
  Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds a new list and a new parameter on every read, so changes to one returned list
        ' never affect another.
        Return New List(Of SqlClient.SqlParameter) From {
              DAL.Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, Me.AssetID)
              }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Copies the SQL parameters into a separate list that callers can extend without touching
        ' SQLParameters.
        Dim st As New List(Of SqlClient.SqlParameter)
        st.AddRange(SQLParameters)
        Return st
      End Get
    End Property

    ''' <summary>
    ''' Leaves AssetID as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal AssetID As Integer?)
      Me.AssetID = AssetID
    End Sub

  End Class

  Public Module Fields

    ''' <summary>
    ''' Public string fields, not constants, each holding its own name in upper case; because they
    ''' are fields, code could reassign them at run time.
    ''' </summary>
    Public ASSETFULLNAME As String = "ASSETFULLNAME"
    Public ASSETID As String = "ASSETID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETSTORAGECOUNT As String = "ASSETSTORAGECOUNT"
    Public BADGECLIENTID As String = "BADGECLIENTID"
    Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public LABELCLIENTID As String = "LABELCLIENTID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
    Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
    Public MODULESERIALNO As String = "MODULESERIALNO"
    Public SALESORDERLINECOUNT As String = "SALESORDERLINECOUNT"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public ASSETMATCHTYPETRAFFICLIGHTID As String = "ASSETMATCHTYPETRAFFICLIGHTID"
    Public MOVEMENTCOUNT As String = "MOVEMENTCOUNT"
    Public ISDESTRUCTIONAPPROVED As String = "ISDESTRUCTIONAPPROVED"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public HANDLINGUNITSTOCKLOCATIONID As String = "HANDLINGUNITSTOCKLOCATIONID"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public ISINHANDLINGUNIT As String = "ISINHANDLINGUNIT"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public ISDESTROYED As String = "ISDESTROYED"
    Public ISDESTRUCTIONLOCKED As String = "ISDESTRUCTIONLOCKED"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
    Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
    Public CONVEYORSTOCKLOCATIONNAME As String = "CONVEYORSTOCKLOCATIONNAME"
    Public DISPATCHLAYERSTOCKLOCATIONFULLNAME As String = "DISPATCHLAYERSTOCKLOCATIONFULLNAME"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public ISALLINSTOCK As String = "ISALLINSTOCK"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public HASDISPATCHEDSALESORDERLINE As String = "HASDISPATCHEDSALESORDERLINE"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public WORKFLOWTYPETRAFFICLIGHTID As String = "WORKFLOWTYPETRAFFICLIGHTID"

    ''' <summary>
    ''' These two values follow the same pattern but are set apart from the list above.
    ''' </summary>
    Public ISCONVEYOR As String = "ISCONVEYOR"
    Public ISNOTCONVEYOR As String = "ISNOTCONVEYOR"

  End Module

End Namespace
