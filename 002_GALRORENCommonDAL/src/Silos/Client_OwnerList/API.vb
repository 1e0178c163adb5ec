' Serves the Client_OwnerList rows through the same cache-or-load pattern, with IsActive,
' IsNotUnknown and ExcludeClientID as request settings and an optional WebUID for per-user
' security. When WebUID is given, Get first resolves the user through DBUser_DALSecurity and
' passes the resulting name to every Finalise call. ApplyLinq then restricts rows to the clients
' that user is permitted to see. Cached tables are not keyed by user, so one loaded table is
' shared across users and the row restriction is reapplied on each call.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos.DBUser_DALSecurity
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Client_OwnerList

   Public Class API

      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Shared by every Get on this instance, whichever user is calling.
      ''' </summary>
      Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "Client_OwnerList"

      Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            Dim IsInList = CacheItemList.Where(Function(item) item.CacheItemID = id)
            Return IsInList.Count = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      ''' <summary>
      ''' ExcludeClientID is sent only to the procedure; ApplyLinq never filters on it, which is why
      ''' cache reuse requires it to match.
      ''' </summary>
      Public Function [Get](Optional IsActive As Boolean = False, Optional IsNotUnknown As Boolean = False, Optional ExcludeClientID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

         Dim cachedItem As New CacheItem(IsActive, IsNotUnknown, ExcludeClientID)

         cachedItem.ProcName = "usp_GetClient_OwnerList"
         cachedItem.RootName = "Client_OwnerList"
         cachedItem.RootDisplayName = "Client_OwnerList"

         Dim procName As String
         Dim loadedData As DataTable
         Dim sqlConn As Connection
         Dim sqlCmd As SqlCommand
         Dim sqlAdp As SqlDataAdapter
         Dim methodStartTime As Long

         Dim securityVariable As String = Nothing

         APSV.LastActivityDateTime = DateTime.Now

         Try

            'security handler
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
               ' In web mode, a call without WebUID returns here without reading the cache or
               ' database, finalised with the last argument set to True.
               cachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return cachedItem
            End If
            If WebUID.HasValue Then
               ' Looks up the user's security row; if that fails, its ExtendedErrorMessage is
               ' returned via Finalise before the cache is touched.
               Dim row = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not row.Success Then
                  cachedItem.Finalise(securityVariable, Nothing, row.ExtendedErrorMessage)
                  Return cachedItem
               Else
                  ' The first row's COMPOSITEUSERNAME becomes securityVariable, which every later
                  ' Finalise call carries.
                  securityVariable = row.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               End If
            End If

            'dig each cache item and remove expired
            For i As Integer = 1 To CacheItemList.Count
               Dim itemToRemove As CacheItem = Nothing
               ' Each item present at the start is taken out and re-added only while it is
               ' unexpired.
               If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToRemove)
            Next

            'get most current first so we load small sets over big
            Dim orderedCacheList = From item In CacheItemList Order By item.ExpiryDateTime Descending

            For Each candidate In orderedCacheList
               ' A truncated set may lack rows that a narrower request would keep, so all three
               ' settings must pass ExactMatch before it is reused.
               If candidate.IsMaxRows Then
                  'if it is the cached max rows then act on secondary parameters
                  If Not ExactMatch(candidate.IsActive, IsActive) OrElse
                        Not ExactMatch(candidate.IsNotUnknown, IsNotUnknown) OrElse
                        Not ExactMatch(candidate.ExcludeClientID, ExcludeClientID)
                     Continue For
                  End If
                  cachedItem = candidate
                  Exit For
               Else
                  ' For a full set, a False IsActive or IsNotUnknown means the cached rows are
                  ' unfiltered on that flag and can be narrowed later; e.g. a cached (False, True)
                  ' item serves a (True, True) request, given a matching ExcludeClientID.
                  If candidate.IsActive = False OrElse candidate.IsActive = IsActive Then
                     If candidate.IsNotUnknown = False OrElse candidate.IsNotUnknown = IsNotUnknown Then
                        ' ExcludeClientID always needs ExactMatch, since only the procedure
                        ' applies it.
                        If ExactMatch(candidate.ExcludeClientID, ExcludeClientID) Then
                           cachedItem = candidate
                           Exit For
                        End If
                     End If
                  End If
               End If
            Next

            'if no suitable cached item available then load
            If cachedItem.MasterData Is Nothing Then

               ' The load-time ticks become the ID that CacheExists looks up; timeout, lifetime
               ' and row cap come from the data layer's settings for this procedure.
               cachedItem.CacheItemID = Date.Now.Ticks
               cachedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_OwnerList)
               cachedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_OwnerList)
               cachedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_OwnerList)


               ' add in cache item params

               sqlConn = New Connection
               sqlCmd = Nothing
               sqlAdp = New SqlDataAdapter
               loadedData = New DataTable
               methodStartTime = Date.Now.Ticks

               cachedItem.Parameters = cachedItem.SQLParameters

               Try

                  APSV.ShowDALHourGlass?.Invoke

                  If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)

                  sqlCmd = New SqlCommand With {.Connection = sqlConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cachedItem.QueryTimeout, .CommandText = cachedItem.ProcName}
                  ' SQLParameters builds a fresh list on each read, so no SqlParameter is shared
                  ' between commands.
                  sqlCmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)

                  sqlAdp.SelectCommand = sqlCmd
                  loadedData.BeginLoadData()
                  sqlAdp.Fill(loadedData)
                  loadedData.EndLoadData()

                  'handle max rows here...
                  'get row count loaded - if > then max rows flag dataset and get rid of extra rows  - gather as we load from sql.
                  Dim rowCount As Integer = loadedData.Rows.Count
                  ' Example: MaxRows 1000 with 1200 rows fetched keeps the first 1000 and flags
                  ' IsMaxRows.
                  If rowCount > cachedItem.MaxRows Then
                     cachedItem.IsMaxRows = True
                     loadedData = loadedData.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
                  End If

                  cachedItem.MasterData = loadedData
                  ' The item is cached before Finalise runs and is visible at once to other
                  ' callers, whatever user they are.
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

               ' A failed load returns the item as-is, without the max-rows callback or ApplyLinq.
               If Not cachedItem.Success Then Return cachedItem

            End If

            If cachedItem.IsMaxRows

               APSV.HandleDALIsMaxRows?.Invoke(cachedItem)

            End If

            ' WebUID is passed on so the per-user client restriction is applied on every call,
            ' whether the table came from the cache or a fresh load.
            Return cachedItem.ApplyLinq(IsActive, IsNotUnknown, WebUID)

         Finally
            APSV.HideDALHourGlass?.Invoke
         End Try

      End Function
   End Class

   Public Class CacheExpiry

   End Class

   Public Class CacheItem

      Inherits GALROREN.Common.DAL.Framework.CacheItem

      Public Property IsActive As Boolean
      Public Property IsNotUnknown As Boolean
      Public Property ExcludeClientID As Integer?

      Public ReadOnly Property SQLParameters As List(Of SqlParameter)
         Get
            Return New List(Of SqlParameter) From {
               ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
               ParameterHelper.CreateParameter("IsNotUnknown", SqlDbType.Bit, ParameterDirection.Input, IsNotUnknown),
               ParameterHelper.CreateParameter("ExcludeClientID", SqlDbType.Int, ParameterDirection.Input, ExcludeClientID)
            }
         End Get
      End Property

      ''' <summary>
      ''' Always holds three parameters, so ApplyLinq always takes its filtering branch.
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
      Public Sub New(IsActive As Boolean, IsNotUnknown As Boolean, ExcludeClientID As Integer?)
         Me.IsActive = IsActive
         Me.IsNotUnknown = IsNotUnknown
         Me.ExcludeClientID = ExcludeClientID
      End Sub

      Public Function ApplyLinq(IsActive As Boolean, IsNotUnknown As Boolean, WebUID As Integer?) As CacheItem

         ' Starts from the cached settings; IsActive and IsNotUnknown are then replaced by the
         ' request's, while ExcludeClientID stays as cached, since the scan required it to pass
         ' ExactMatch.
         Dim result = New CacheItem(Me.IsActive, Me.IsNotUnknown, ExcludeClientID)
         result.IsActive = IsActive
         result.IsNotUnknown = IsNotUnknown
         result.CacheItemID = CacheItemID
         result.CacheExpiryMins = CacheExpiryMins
         result.ExpiryDateTime = ExpiryDateTime
         result.ProcName = ProcName
         result.RootName = RootName
         result.RootDisplayName = RootDisplayName
         result.IsMaxRows = IsMaxRows

         'get any client filters/restrictions for security
         Dim SecurityClientIDs As New List(Of Integer?)
         If WebUID.HasValue Then
            ' Fetches the user's row-security table and collects its distinct CLIENTID values as
            ' the permitted clients.
            Dim rowsec As DataTable = APSV.DataLayer.RowSecurity.Get(, WebUID, False, True).Data
            SecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(rowsec, RowSecurity.Fields.CLIENTID)
         End If

         'set parameter values for linq queries
         If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

            Dim LinqData As IEnumerable(Of DataRow)
            Try
               ' With WebUID, a row passes when its CLIENTID is null or in the permitted list;
               ' e.g. permitted {3, 7} keeps rows for 3 and null but drops 5. IsActive and
               ' IsNotUnknown, when True, further require the ISACTIVE and ISNOTUNKNOWN columns to
               ' be True; a DBNull there throws and is wrapped below.
               LinqData = (From row In MasterData.AsEnumerable
                  Where (Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse SecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) AndAlso
                     (Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                     (Not result.IsNotUnknown OrElse (result.IsNotUnknown AndAlso row.Field(Of Boolean)(Fields.ISNOTUNKNOWN)))
                  Select row).ToList()

            Catch ex As Exception
               Throw New Exception("Linq filtering exception for Client_OwnerList", ex)
            End Try

            'filtering data
            If LinqData IsNot Nothing AndAlso LinqData.Count > 0 Then
               result.MasterData = LinqData.CopyToDataTable
            Else
               ' If no rows survive, Clone gives an empty table with the same columns, since
               ' CopyToDataTable rejects an empty sequence.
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
      Public ISUNKNOWN As String = "ISUNKNOWN"
      Public ISNOTUNKNOWN As String = "ISNOTUNKNOWN"
      Public EXCLUDECLIENTID As String = "EXCLUDECLIENTID"
   End Module

End Namespace
