' Runs the usp_ProcessStockLocation_HandlingUnitParentStockLocationID stored procedure with a
' parent stock location name and a stock location ID, after optional user permission checks.
' Execute returns a ProcResult on every path. It returns early on a web call without a user or
' when a check fails, and otherwise returns after the procedure runs. While the command runs,
' Proc_InfoMessage gathers server messages into a builder field, which is then attached to the
' result. After each run, related caches are expired and the connection is closed.
Imports System.Text
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Generic
Imports System.Collections.Concurrent

Namespace Silos.StockLocation_HandlingUnitParentStockLocationID
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  ''' <summary>
  ''' Cache items held by this API; CacheExists searches them by ID.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "StockLocation_HandlingUnitParentStockLocationID"

  ''' <summary>
  ''' True only when exactly one item has the given ID, so both zero matches and duplicate matches
  ''' give False.
  ''' </summary>
  Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(Optional ByVal ParentStockLocationName As String = Nothing, Optional ByVal StockLocationID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As ProcResult


    Dim lstParam As New List(Of SqlParameter)
    Dim compositeUserName As String = Nothing

    ' Set before any check, so rejected calls still count as activity.
    APSV.LastActivityDateTime = Date.Now

    Try

      lstParam.Add(ParameterHelper.CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
      lstParam.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

      'set up structure to hold results
      Dim procResult As New ProcResult With {.ProcName = "usp_ProcessStockLocation_HandlingUnitParentStockLocationID", .RootName = "StockLocation_HandlingUnitParentStockLocationID", .Parameters = lstParam, .ProcType = Constants.Enums.ProcType.PROCESS}

      ' Web mode needs a user; without one, the result is finalised and returned without touching
      ' the database.
      If APSV.IsWeb AndAlso WebUID Is Nothing Then
        procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return procResult
      End If

      ' Two lookups gate the call: first the user record, then the full-access check for that
      ' user's role. A failed lookup or an empty access result returns here.
      If WebUID IsNot Nothing Then

        Dim cacheItemUser As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not cacheItemUser.Success Then
          procResult.Finalise(compositeUserName, Nothing, cacheItemUser.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        ' Reads the first row of the user lookup; the same row supplies the role ID for the next
        ' check.
        compositeUserName = cacheItemUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        Dim cacheItem As Framework.CacheItem = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cacheItemUser.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

        If Not cacheItem.Success Then
          procResult.Finalise(compositeUserName, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If

        If cacheItem.Data.IsEmpty Then
          procResult.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If

      End If

      'fire off the event
      APSV.ShowDALHourGlass?.Invoke()

      'Create new instances of the connection and command objects
      Dim conn As New Framework.Connection
      Dim cmd As New SqlCommand

      ' Start is passed to Finalise only from this stage on; the earlier returns pass Nothing.
      Dim Start As Long = DateTime.Now.Ticks

      _infoMessage = New StringBuilder
      Try

        'open a connection to the database
        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          ' Sends a failed open to the general Catch below, carrying the connection's error text.
          Throw New Exception(conn.ConnectionError)
        End If

        'Assign connection object
        cmd.Connection = conn.Conn

        'Tell SQL Server we are listing the name of a stored proc
        cmd.CommandType = Data.CommandType.StoredProcedure

        'set timeout value
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_HandlingUnitParentStockLocationID)

        'Pass along the name of the procedure to execute
        cmd.CommandText = procResult.ProcName

        'add saved param list
        cmd.Parameters.AddRange(lstParam.ToArray)

        'Execute the procedure
        ' Collects server info messages. The builder is an instance field, so calls sharing this
        ' API also share one message buffer.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        ' Runs only after a successful execute outside web mode.
        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20240)

        'success
        procResult.Finalise(compositeUserName, Start, Nothing, Nothing, Nothing, False)

      Catch sqlEx As SqlException
        procResult.Finalise(compositeUserName, Start, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        procResult.Finalise(compositeUserName, Start, Nothing, ex, Nothing, False)
      Finally
        procResult.Information = _infoMessage
        ' Detaches the handler so later messages on this connection stop reaching this instance's
        ' buffer.
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        'in case any related cache exists, expire here
        CacheExpiry.ExpireProcessRelatedCache()
        ' Related caches have already been expired at this point, whether the procedure succeeded
        ' or failed.
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      ' The outer Finally hides the hourglass on every exit, including the early returns made
      ' before it was shown.
      Return procResult

    Finally
      'fire off the event
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function


  ''' <summary>
  ''' Appends each server message as its own line to the builder created by the current Execute.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
