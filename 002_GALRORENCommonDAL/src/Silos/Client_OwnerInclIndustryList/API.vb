' Serves the Client_OwnerInclIndustryList rows from an in-memory cache, calling the stored
' procedure only when no cached table can answer the request. Get purges expired entries, then
' scans the rest newest-expiry first for one whose IsActive setting covers the request. Failing
' that, it loads, caps the rows at the configured maximum and adds the item to CacheItemList,
' which all calls on one API instance share. Every successful answer is a new CacheItem from
' ApplyLinq holding its own table, so the cached DataTable is never handed out.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Client_OwnerInclIndustryList

   Public Class API

      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Shared by every Get on this instance; the thread-safe collection lets calls take items out
      ''' and re-add them during the expiry purge.
      ''' </summary>
      Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "Client_OwnerInclIndustryList"

      ''' <summary>
      ''' True only when exactly one cached item has this ID; IDs are the clock ticks at load time.
      ''' </summary>
      Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            Dim IsInList = CacheItemList.Where(Function(item) item.CacheItemID = id)
            Return IsInList.Count = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

         ' If the scan finds no candidate, this item keeps MasterData Nothing, and that is what
         ' triggers the load below.
         Dim cachedItem As New CacheItem(IsActive)

         cachedItem.ProcName = "usp_GetClient_OwnerInclIndustryList"
         cachedItem.RootName = "Client_OwnerInclIndustryList"
         cachedItem.RootDisplayName = "Client_OwnerInclIndustryList"

         Dim procName As String
         Dim loadedData As DataTable
         Dim sqlConn As Connection
         Dim sqlCmd As SqlCommand
         Dim sqlAdp As SqlDataAdapter
         Dim methodStartTime As Long

         Dim securityVariable As String = Nothing

         APSV.LastActivityDateTime = DateTime.Now

         Try

            'dig each cache item and remove expired
            ' Expired items are taken out before matching, so an expired set is never served.
            For i As Integer = 1 To CacheItemList.Count
               Dim itemToRemove As CacheItem = Nothing
               ' Runs once per item present at the start: each is taken out and re-added only if
               ' its expiry is still ahead, so 3 items with one expired leave 2.
               If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToRemove)
            Next

            'get most current first so we load small sets over big
            Dim orderedCacheList = From item In CacheItemList Order By item.ExpiryDateTime Descending

            For Each candidate In orderedCacheList
               ' A truncated set may lack rows that a narrower request would keep, so it is reused
               ' only when ExactMatch accepts its IsActive against the request's.
               If candidate.IsMaxRows Then
                  'if it is the cached max rows then act on secondary parameters
                  If Not ExactMatch(candidate.IsActive, IsActive)
                     Continue For
                  End If
                  cachedItem = candidate
                  Exit For
               Else
                  ' An item loaded with IsActive False serves either request, because ApplyLinq
                  ' narrows it to active rows when asked; one loaded with True serves only True.
                  If candidate.IsActive = False OrElse candidate.IsActive = IsActive Then
                     cachedItem = candidate
                     Exit For
                  End If
               End If
            Next

            'if no suitable cached item available then load
            If cachedItem.MasterData Is Nothing Then

               ' The load-time ticks become the ID that CacheExists looks up.
               cachedItem.CacheItemID = Date.Now.Ticks
               cachedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_OwnerInclIndustryList)
               cachedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_OwnerInclIndustryList)
               cachedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_OwnerInclIndustryList)


               ' add in cache item params

               sqlConn = New Connection
               sqlCmd = Nothing
               sqlAdp = New SqlDataAdapter
               loadedData = New DataTable
               methodStartTime = Date.Now.Ticks

               cachedItem.Parameters = cachedItem.SQLParameters

               Try

                  APSV.ShowDALHourGlass?.Invoke

                  ' A failed open throws with the connection's error text, which the general
                  ' Exception handler passes to Finalise.
                  If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)

                  sqlCmd = New SqlCommand With {.Connection = sqlConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cachedItem.QueryTimeout, .CommandText = cachedItem.ProcName}
                  sqlCmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)

                  sqlAdp.SelectCommand = sqlCmd
                  loadedData.BeginLoadData()
                  sqlAdp.Fill(loadedData)
                  loadedData.EndLoadData()

                  'handle max rows here...
                  'get row count loaded - if > then max rows flag dataset and get rid of extra rows  - gather as we load from sql.
                  Dim rowCount As Integer = loadedData.Rows.Count
                  ' Example: MaxRows 500 with 620 rows fetched keeps the first 500 and sets
                  ' IsMaxRows, which later raises HandleDALIsMaxRows.
                  If rowCount > cachedItem.MaxRows Then
                     cachedItem.IsMaxRows = True
                     loadedData = loadedData.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
                  End If

                  cachedItem.MasterData = loadedData
                  ' The item is added before Finalise runs, so it is already visible to other
                  ' calls on this instance.
                  CacheItemList.Add(cachedItem)

                  cachedItem.Finalise(securityVariable, methodStartTime)

               Catch ex As SqlException

                  cachedItem.Finalise(securityVariable, methodStartTime, , , ex)

               Catch ex As Exception

                  cachedItem.Finalise(securityVariable, methodStartTime, , ex)

               Finally
                  If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                  sqlConn.Dispose()
                  sqlAdp.Dispose()
               End Try

               ' A failed load returns the raw item, skipping the max-rows callback and ApplyLinq.
               If Not cachedItem.Success Then Return cachedItem

            End If

            If cachedItem.IsMaxRows

               APSV.HandleDALIsMaxRows?.Invoke(cachedItem)

            End If

            Return cachedItem.ApplyLinq(IsActive)

         Finally
            ' Runs on every exit, including early returns where ShowDALHourGlass was never
            ' invoked.
            APSV.HideDALHourGlass?.Invoke
         End Try

      End Function

   End Class

   Public Class CacheExpiry

   End Class

   Public Class CacheItem

      Inherits GALROREN.Common.DAL.Framework.CacheItem

      Public Property IsActive As Boolean

      Public ReadOnly Property SQLParameters As List(Of SqlParameter)
         Get
            Return New List(Of SqlParameter) From {
               ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
            }
         End Get
      End Property

      ''' <summary>
      ''' Always holds the single IsActive parameter, so ApplyLinq always takes its filtering
      ''' branch.
      ''' </summary>
      Public ReadOnly Property LinqParameters As List(Of SqlParameter)
         Get
            Dim _parameters As New List(Of SqlParameter)
            _parameters.AddRange(SQLParameters)
            Return _parameters
         End Get
      End Property

      Public Sub New()
      End Sub
      Public Sub New(IsActive As Boolean)
         Me.IsActive = IsActive
      End Sub

      Public Function ApplyLinq(IsActive As Boolean) As CacheItem

         ' Built with the cached setting and then overwritten with the request's, so the copy
         ' reports what was asked for while keeping the cache's ID, expiry and max-rows flag.
         Dim result = New CacheItem(Me.IsActive)
         result.IsActive = IsActive
         result.CacheItemID = CacheItemID
         result.CacheExpiryMins = CacheExpiryMins
         result.ExpiryDateTime = ExpiryDateTime
         result.ProcName = ProcName
         result.RootName = RootName
         result.RootDisplayName = RootDisplayName
         result.IsMaxRows = IsMaxRows

         'set parameter values for linq queries
         If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim LinqData As IEnumerable(Of DataRow)
            Try
               ' IsActive False lets every row through; True keeps only rows whose ISACTIVE is
               ' True. A DBNull in that column makes Field(Of Boolean) throw, which surfaces as
               ' the wrapped exception.
               LinqData = (From row In MasterData.AsEnumerable
                  Where Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                  Select row).ToList()

            Catch ex As Exception
               Throw New Exception("Linq filtering exception for Client_OwnerInclIndustryList", ex)
            End Try

            'filtering data
            If LinqData IsNot Nothing AndAlso LinqData.Count > 0 Then
               result.MasterData = LinqData.CopyToDataTable
            Else
               ' CopyToDataTable throws on an empty sequence, so no matches yield Clone: the same
               ' columns with no rows.
               result.MasterData = MasterData.Clone
            End If

         Else
            result.MasterData = MasterData.Copy
         End If

         Return result

      End Function

   End Class

   Public Module Fields
      Public CLIENTID As String = "CLIENTID"
      Public CLIENTNAME As String = "CLIENTNAME"
      Public ISACTIVE As String = "ISACTIVE"
   End Module

End Namespace
