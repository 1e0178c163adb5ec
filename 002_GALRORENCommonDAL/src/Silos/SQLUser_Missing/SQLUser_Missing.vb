' Fetches the SQLUser_Missing rowset through a stored procedure that takes no parameters, and
' keeps the results in a per-instance in-memory cache. Get first drops expired entries, then
' returns the cached item with the latest expiry if one exists. Only when none exists does it
' connect with the constructor's credentials, fill a DataTable, trim it to the configured row
' limit and cache it. Database failures are recorded through Finalise on the returned item rather
' than thrown.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SQLUser_Missing
''' <summary>
''' DAL API for the CacheItem Class
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' One cache per API instance; the expiry sweep in Get relies on the collection's default FIFO
  ''' queue to visit every entry exactly once.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id; zero matches or duplicates both give
      ' False.
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property
  Friend Property CacheName As String = "SQLUser_Missing"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Function to Get an object of the SQLUser_Missing of CacheItem type from database or cache
  ''' </summary>
  ''' 
  Public Function [Get]() As CacheItem

    Dim result As New CacheItem
    result.ProcName = "usp_Permissions_GetSQLUser_Missing"
    result.RootName = "SQLUser_Missing"
    result.RootDisplayName = "SQLUser_Missing"

    Dim err As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now

    Try

      ' Flush any expired cache items
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' Count is read once when the loop starts, so each entry is taken once: live ones are
        ' re-queued at the end and expired ones are dropped. An empty cache runs the loop zero
        ' times.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      ' There are no search keys, so any surviving entry can serve the call; ordering by expiry
      ' picks the freshest one, whose filled MasterData skips the query below.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
        result = item
        Exit For
      Next

      If result.MasterData Is Nothing Then

        ' The tick count of the query time becomes the id that CacheExists looks up.
        result.CacheItemID = DateTime.Now.Ticks

        result.QueryTimeout() = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Missing)
        result.CacheExpiryMins() = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Missing)
        result.MaxRows() = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Missing)

        Dim DBConnHelper As New Connection
        Dim Command As SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Table As New DataTable
        Dim SQLExecuteTime As Long = DateTime.Now.Ticks

        ' Set the search criteria as SQL Parameters

        result.Parameters = result.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not DBConnHelper.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(DBConnHelper.ConnectionError)
          End If

          Command = New SqlClient.SqlCommand With {.Connection = DBConnHelper.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          Command.Parameters.AddRange(result.SQLParameters.ToArray)

          Adapter.SelectCommand = Command
          Table.BeginLoadData()
          Adapter.Fill(Table)
          Table.EndLoadData()

          Dim rowcount As Integer = Table.Rows.Count
          ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
          ' rows are kept; a MaxRows of Nothing means no limit.
          If result.MaxRows IsNot Nothing AndAlso rowcount > CInt(result.MaxRows) Then
            result.IsMaxRows = True
            Table = Table.AsEnumerable().Take(CInt(result.MaxRows)).CopyToDataTable()
          End If

          result.MasterData = Table

          CacheItemList.Add(result)

          result.Finalise(err, SQLExecuteTime, Nothing, Nothing, Nothing, False)

        Catch sex As SqlClient.SqlException

          ' The SqlException goes in its own argument, apart from other exceptions, so Finalise
          ' receives database errors separately.
          result.Finalise(err, SQLExecuteTime, Nothing, Nothing, sex, False)

        Catch ex As Exception

          result.Finalise(err, SQLExecuteTime, Nothing, ex, Nothing, False)

        Finally
          If DBConnHelper IsNot Nothing Then
            DBConnHelper.CloseConn()
          End If
          DBConnHelper.Dispose()
          Adapter.Dispose()
        End Try

        ' Success is read after Finalise; a failed fetch returns at once and never reaches the
        ' max-rows handler.
        If Not result.Success Then
          Return result
        End If

      End If

      ' This also runs on cache hits, so a truncated cached table raises the handler on every call
      ' that reuses it.
      If result.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(result)
      End If

      Return result

    Finally
      ' The outer Finally hides the busy indicator on every exit, including cache hits where it
      ' was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry : End Class

''' <summary>
''' DAL Cache Item definition
''' </summary>
''' 
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Create a List of SqlParmeter objects to hold the search criteria for the Procedure
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)

    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Return parameters
    End Get

  End Property

  ''' <summary>
  ''' Create a List of SqlParmeter objects to hold the search criteria for Linq
  ''' </summary>
  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

End Class

Public Module Fields

  Public USERNAME As String = "USERNAME"

End Module

End Namespace
