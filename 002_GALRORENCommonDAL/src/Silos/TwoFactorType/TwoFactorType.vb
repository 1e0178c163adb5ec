' Loads the two-factor type list from the usp_Permissions_GetTwoFactorType stored procedure and
' keeps it in an in-memory cache held by each API instance. API.Get first drops expired entries
' from CacheItemList and reuses the entry that expires latest. Only when no entry is left does it
' open a connection with the constructor's credentials, fill a DataTable, cap it at MaxRows and
' store the result as a new entry. The CacheItem subclass supplies the procedure's parameter list,
' which is empty here, and CacheExists reports whether an entry with a given id is still held.
Imports GALROREN.Common.ClassExtensions
Imports System.Collections.Concurrent, GALROREN.Common.Helpers
Imports Microsoft.Data
Namespace Silos.TwoFactorType

#Region " Fields "
Public Module Fields
  Public TWOFACTORTYPEID As String = "TWOFACTORTYPEID"
  Public TWOFACTORTYPENAME As String = "TWOFACTORTYPENAME"
End Module

#End Region

#Region " Cache Item "
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Builds a new empty list on each read, so the procedure is always called with no parameters.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim LS_Parameters As New List(Of SqlClient.SqlParameter)
      Return LS_Parameters
    End Get
  End Property

  ''' <summary>
  ''' Returns a fresh copy of SQLParameters, so a caller can change it without touching the list
  ''' given to the command.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim LS_Parameters As New List(Of SqlClient.SqlParameter)
      LS_Parameters.AddRange(SQLParameters)
      Return LS_Parameters
    End Get
  End Property

End Class
#End Region

#Region " Cache Expiry "
Public Class CacheExpiry

End Class
#End Region

#Region " API "
Public Class API

  ''' <summary>
  ''' Server, database and login used for every load; fixed when the API is constructed.
  ''' </summary>
  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  ''' <summary>
  ''' Holds the loaded results for this API instance; an entry is added only after its MasterData is
  ''' filled, so any entry found here carries data.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TwoFactorType"

  Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region " Properties "
  ''' <summary>
  ''' True only when exactly one held entry has this id; ids are the Date.Now.Ticks value taken at
  ''' load time.
  ''' </summary>
  Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Get "
  ''' <summary>
  ''' When WebUID is given, the user's composite name is looked up and passed to Finalise along with
  ''' the result.
  ''' </summary>
  Public Overloads Function [Get](Optional WebUID As Integer? = Nothing) As CacheItem
    Dim CI_Cache As New CacheItem
    With CI_Cache
      .ProcName = "usp_Permissions_GetTwoFactorType"
      .RootName = "TwoFactorType"
      .RootDisplayName = "TwoFactorType"
    End With
    Dim S_CurrentLoginName As String = Nothing
    ' Recorded on every call, including cache hits and early returns.
    APSV.LastActivityDateTime = Date.Now
    Try

      ' In web mode, a caller with no user id gets an empty, finalised item and no database work
      ' is done.
      If APSV.IsWeb AndAlso (Not WebUID.HasValue) Then
        ' Dont create, return an empty cache item
        CI_Cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return CI_Cache
      End If

      If WebUID.HasValue Then
        ' get LoginName from User's ID whenever it is passed
        Dim ci As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        ' A failed user lookup ends the call and passes back the lookup's error message.
        If Not ci.Success Then
          CI_Cache.Finalise(S_CurrentLoginName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
          Return CI_Cache
        Else
          ' Only the first row of the user lookup is read.
          S_CurrentLoginName = ci.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      ' remove any expired cache items and find the most recent one
      For i As Integer = 1 To CacheItemList.Count
        ' Count is read once, so each entry present at the start is taken once. The default queue
        ' takes from the front and Add re-appends survivors at the back, leaving only entries
        ' whose ExpiryDateTime is still in the future.
        Dim cia As CacheItem = Nothing
        If CacheItemList.TryTake(cia) AndAlso cia.ExpiryDateTime > Date.Now Then CacheItemList.Add(cia)
      Next
      ' The surviving entry with the latest expiry is reused as it is; if none survive, CI_Cache
      ' stays the new item, which has not been loaded.
      For Each ci In From Item In CacheItemList Order By Item.ExpiryDateTime Descending
        CI_Cache = ci
        Exit For
      Next

      ' add new cache item if needed  
      If CI_Cache.MasterData Is Nothing Then
        ' The tick count at load time becomes the id that CacheExists matches.
        CI_Cache.CacheItemID = Date.Now.Ticks
        CI_Cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorType)
        CI_Cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorType)
        CI_Cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorType)

        ' get master data
        Dim SQLConn As New Framework.Connection
        Dim SQLCmd As SqlClient.SqlCommand
        Dim SQLDA As New SqlClient.SqlDataAdapter
        Dim SQLDT As New DataTable
        Dim i_queryid As Long = Date.Now.Ticks

        CI_Cache.Parameters = CI_Cache.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()
          ' A failed open is raised as an exception, so the general Catch records ConnectionError
          ' through Finalise.
          If Not SQLConn.OpenConn(_AppDBCredentials.Server, _AppDBCredentials.Database, _AppDBCredentials.UserName, _AppDBCredentials.Password) Then Throw New Exception(SQLConn.ConnectionError)

          SQLCmd = New SqlClient.SqlCommand
          With SQLCmd
            .Connection = SQLConn.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = CI_Cache.QueryTimeout
            .CommandText = CI_Cache.ProcName
            .Parameters.AddRange(CI_Cache.SQLParameters.ToArray)
          End With
          With SQLDA
            .SelectCommand = SQLCmd
          End With
          With SQLDT
            .BeginLoadData()
            SQLDA.Fill(SQLDT)
            .EndLoadData()
          End With

          ' Example: with MaxRows 500 and 520 rows returned, IsMaxRows is set and the first 500
          ' rows are kept.
          If SQLDT.Rows.Count > CI_Cache.MaxRows Then
            CI_Cache.IsMaxRows = True
            SQLDT = SQLDT.AsEnumerable.Take(CI_Cache.MaxRows).CopyToDataTable
          End If

          CI_Cache.MasterData = SQLDT
          ' The entry is cached before Finalise and only after a successful fill, so a failed load
          ' leaves the cache unchanged.
          CacheItemList.Add(CI_Cache)

          CI_Cache.Finalise(S_CurrentLoginName, i_queryid, Nothing, Nothing, Nothing, False)
        Catch sqex As SqlClient.SqlException
          CI_Cache.Finalise(S_CurrentLoginName, i_queryid, Nothing, Nothing, sqex, False)
        Catch ex As Exception
          CI_Cache.Finalise(S_CurrentLoginName, i_queryid, Nothing, ex, Nothing, False)
        Finally
          If SQLConn IsNot Nothing Then SQLConn.CloseConn()
          SQLConn.Dispose()
          SQLDA.Dispose()
        End Try

        ' A failed load returns early and skips the max-rows callback.
        If Not CI_Cache.Success Then
          Return CI_Cache
        End If
      End If

      ' Runs for cache hits as well as fresh loads, because IsMaxRows stays on the cached item.
      If CI_Cache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CI_Cache)
      Return CI_Cache

    Finally
      ' Hides the hourglass on every exit path, including paths that never showed it.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#Region " Helper Methods "
#End Region

End Class
#End Region

End Namespace
