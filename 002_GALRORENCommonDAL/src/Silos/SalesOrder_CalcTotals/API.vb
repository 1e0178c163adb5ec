' Runs the usp_ProcessSalesOrder_CalcTotals stored procedure as a process call and reports the
' outcome in a ProcResult. Execute builds the parameters, requires web callers to supply a WebUID,
' and checks that user's role permission before connecting. Server info messages raised during the
' call are gathered by Proc_InfoMessage into _infoMessage and attached to the result. Related
' caches are expired afterwards, whether the call succeeded or not.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrder_CalcTotals

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each database call; Proc_InfoMessage appends to whichever buffer is
    ''' current.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_CalcTotals"

    ''' <summary>
    ''' IsUpdated defaults to False, because Nothing converts to False for a Boolean, and it is then
    ''' sent as bit 0. WebUID is used only for the security check and is not passed to the
    ''' procedure.
    ''' </summary>
    Public Function Execute(
      Optional ByVal SalesOrderID As Integer? = Nothing,
      Optional ByVal DispatchOrderID As Integer? = Nothing,
      Optional ByVal PrevStockCageStockLocationID As Integer? = Nothing,
      Optional ByVal SalesOrderLoadID As Integer? = Nothing,
      Optional ByVal IsUpdated As Boolean = Nothing,
      Optional WebUID As Integer? = Nothing) As ProcResult

      Dim sqlParams As New List(Of SqlParameter)
      Dim currentUsername As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try

        sqlParams.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        sqlParams.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
        sqlParams.Add(ParameterHelper.CreateParameter("PrevStockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, PrevStockCageStockLocationID))
        sqlParams.Add(ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID))
        sqlParams.Add(ParameterHelper.CreateParameter("IsUpdated", SqlDbType.Bit, ParameterDirection.Input, IsUpdated))

        Dim result As New ProcResult With {.ProcName = "usp_ProcessSalesOrder_CalcTotals", .RootName = "SalesOrder_CalcTotals", .Parameters = sqlParams, .ProcType = Constants.Enums.ProcType.PROCESS}

        ' In web mode, a call without a WebUID returns before any lookup or database work.
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        If WebUID.HasValue Then
          Dim currentUserresult As CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not currentUserresult.Success Then
            result.Finalise(currentUsername, Nothing, currentUserresult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          ' Reads the first row of the user lookup, so that lookup must return at least one row.
          currentUsername = currentUserresult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' Checks the user's role ID together with the fixed value 523; an empty result below
          ' means the user lacks permission.
          currentUserresult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, currentUserresult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not currentUserresult.Success Then
            result.Finalise(currentUsername, Nothing, currentUserresult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          If GeneralHelpers.IsEmpty(currentUserresult.Data) Then
            result.Finalise(currentUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
        End If

        ' Shown only after the security checks pass, while the outer Finally hides it on every
        ' exit.
        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim saveCmd As New SqlCommand
        Dim procStart As Long = Date.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If
          saveCmd.Connection = conn.Conn
          saveCmd.CommandType = CommandType.StoredProcedure
          saveCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_CalcTotals)
          saveCmd.CommandText = result.ProcName
          saveCmd.Parameters.AddRange(sqlParams.ToArray())
          ' SqlConnection raises InfoMessage for low-severity server messages such as PRINT
          ' output, and these are collected while the procedure runs.
          AddHandler saveCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          saveCmd.ExecuteNonQuery()
          ' Outside web mode, a cache-expiry entry is saved with the fixed value 16318, and only
          ' after the procedure succeeds.
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16318)
          End If
          result.Finalise(currentUsername, procStart, Nothing, Nothing, Nothing, False)
        Catch sqlex As SqlException
          result.Finalise(currentUsername, procStart, Nothing, Nothing, sqlex, False)
        Catch ex As Exception
          result.Finalise(currentUsername, procStart, Nothing, ex, Nothing, False)
        Finally
          ' Messages are attached even when the call failed.
          result.Information = _infoMessage
          ' saveCmd.Connection is still Nothing if OpenConn failed, so the handler is removed only
          ' when it was attached.
          If Not saveCmd.Connection Is Nothing Then
            RemoveHandler saveCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and on failure alike, before the connection closes.
          Call CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try
        Return result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
