' Reads the unauthorised-session list through usp_Permissions_GetUnauthorisedSession and caches it
' per API instance. Each API.Get call discards expired entries, hands back the one expiring last,
' and queries the database only when nothing valid remains. A fresh load fills a DataTable, trims
' it to the configured MaxRows and adds it to CacheItemList before finalising. The procedure takes
' no parameters, and the caller's login name is never resolved, so Finalise always receives
' Nothing for it.
Imports GALROREN.Common.ClassExtensions
Imports System.Collections.Concurrent, GALROREN.Common.Helpers
Imports Microsoft.Data
Namespace Silos.UnauthorisedSession

#Region " Fields "
''' <summary>
''' Column-name constants for the session rows, each equal to its own name.
''' </summary>
Public Module Fields
  Public APPNAME As String = "APPNAME"
  Public DBUSERID As String = "DBUSERID"
  Public DISPLAYNAME As String = "DISPLAYNAME"
  Public EMAILADDRESS As String = "EMAILADDRESS"
  Public LOGINNAME As String = "LOGINNAME"
  Public MACHINENAME As String = "MACHINENAME"
  Public USERNAME As String = "USERNAME"
  Public LOGINDATETIME As String = "LOGINDATETIME"
  Public PROCESSID As String = "PROCESSID"
  Public SQLSESSIONID As String = "SQLSESSIONID"
End Module

#End Region

#Region " Cache Item "
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' A new empty list on every read: the procedure takes no parameters.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim LS_Parameters As New List(Of SqlClient.SqlParameter)
      Return LS_Parameters
    End Get
  End Property

  ''' <summary>
  ''' Copies SQLParameters into a separate list that a caller may change freely.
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

  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  ''' <summary>
  ''' Per-instance cache; entries reach it only after MasterData is set, so a reused entry always
  ''' has rows loaded.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "UnauthorisedSession"

  Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region " Properties "
  ''' <summary>
  ''' Returns False when two entries share an id, since it requires a count of exactly one.
  ''' </summary>
  Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property
#End Region

#Region " Get "
  ''' <summary>
  ''' Unlike other silos, takes no user id and has no web-mode early exit.
  ''' </summary>
  Public Overloads Function [Get]() As CacheItem
    Dim CI_Cache As New CacheItem
    With CI_Cache
      .ProcName = "usp_Permissions_GetUnauthorisedSession"
      .RootName = "UnauthorisedSession"
      .RootDisplayName = "UnauthorisedSession"
    End With
    Dim S_CurrentLoginName As String = Nothing
    ' Updated on every call, whether or not the database is queried.
    APSV.LastActivityDateTime = Date.Now
    Try


      ' remove any expired cache items and find the most recent one
      For i As Integer = 1 To CacheItemList.Count
        Dim cia As CacheItem = Nothing
        ' The count is taken before the loop, so every entry is examined once; an expired one is
        ' taken and not put back, while a live one is re-added at the back of the queue.
        If CacheItemList.TryTake(cia) AndAlso cia.ExpiryDateTime > Date.Now Then CacheItemList.Add(cia)
      Next
      ' The latest-expiring entry is returned unchanged, with no new Finalise call; with none
      ' left, the new unloaded item goes on to be filled.
      For Each ci In From Item In CacheItemList Order By Item.ExpiryDateTime Descending
        CI_Cache = ci
        Exit For
      Next

      ' add new cache item if needed  
      If CI_Cache.MasterData Is Nothing Then
        ' The load time in ticks serves as the id checked by CacheExists.
        CI_Cache.CacheItemID = Date.Now.Ticks
        CI_Cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)
        CI_Cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)
        CI_Cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetUnauthorisedSession)

        ' get master data
        Dim SQLConn As New Framework.Connection
        Dim SQLCmd As SqlClient.SqlCommand
        Dim SQLDA As New SqlClient.SqlDataAdapter
        Dim SQLDT As New DataTable
        Dim i_queryid As Long = Date.Now.Ticks

        CI_Cache.Parameters = CI_Cache.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()
          ' An unopened connection becomes an exception so that the Catch below finalises it with
          ' ConnectionError.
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

          ' Example: MaxRows 200 against 250 rows sets IsMaxRows and keeps rows 1 to 200.
          If SQLDT.Rows.Count > CI_Cache.MaxRows Then
            CI_Cache.IsMaxRows = True
            SQLDT = SQLDT.AsEnumerable.Take(CI_Cache.MaxRows).CopyToDataTable
          End If

          CI_Cache.MasterData = SQLDT
          ' Only a successful fill reaches this line, so failures are never cached.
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

        ' A failed item is returned before the max-rows handler can see it.
        If Not CI_Cache.Success Then
          Return CI_Cache
        End If
      End If

      ' A cached item keeps IsMaxRows, so later hits also raise the handler.
      If CI_Cache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CI_Cache)
      Return CI_Cache

    Finally
      ' Always runs, so the hourglass is hidden even after a cache hit.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#Region " Helper Methods "
#End Region

End Class
#End Region

End Namespace
