' Wraps one call to the stored procedure usp_ProcessSalesOrderLine_CheckInDuplicate. Execute turns
' its optional arguments into input parameters, opens a connection from the credentials given to
' the constructor, runs the procedure as a non-query and returns a ProcResult describing the
' outcome. Server info messages raised during the call are collected by Proc_InfoMessage into a
' builder that Execute creates fresh for each call and attaches to the result. Errors raised while
' opening or executing are recorded on the result through Finalise rather than thrown.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_CheckInDuplicate
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each database call and filled only by Proc_InfoMessage; its text
    ''' becomes the result's Information.
    ''' </summary>
    Dim _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_CheckInDuplicate"

    ''' <summary>
    ''' Counts matching items, so it is True only when exactly one item has the id. With no match,
    ''' or with two items sharing id 5, it returns False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
 Optional AssetModelName As String = Nothing,
           Optional AssetSerialNo As String = Nothing,
           Optional AssetTypeName As String = Nothing,
           Optional BadgeClientName As String = Nothing,
           Optional DuplicateText As String = Nothing,
           Optional LabelClientName As String = Nothing,
           Optional ManufacturerName As String = Nothing,
           Optional ManufactureYear As System.Nullable(Of Integer) = Nothing,
           Optional SalesOrderNo As System.Nullable(Of Integer) = Nothing,
           Optional CheckedInDateTime As System.Nullable(Of Date) = Nothing,
           Optional NoOfCaps As System.Nullable(Of Integer) = Nothing,
           Optional AssetID As System.Nullable(Of Integer) = Nothing,
           Optional ManufacturerSerialNo As String = Nothing,
           Optional ModuleSerialNo As String = Nothing
         ) As ProcResult

      Dim args As New List(Of SqlClient.SqlParameter)
      Dim response As String = Nothing
      ' Stamped before anything else, so activity is recorded even if building the parameters
      ' fails.
      APSV.LastActivityDateTime = Date.Now()

      Try
        ' The parameter names must match the procedure's parameter names, since the command is run
        ' as a stored procedure with these parameters.
        args.Add(ParameterHelper.CreateParameter("AssetModelName", SqlDbType.VarChar, ParameterDirection.Input, AssetModelName))
        args.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
        args.Add(ParameterHelper.CreateParameter("AssetTypeName", SqlDbType.VarChar, ParameterDirection.Input, AssetTypeName))
        args.Add(ParameterHelper.CreateParameter("BadgeClientName", SqlDbType.VarChar, ParameterDirection.Input, BadgeClientName))
        args.Add(ParameterHelper.CreateParameter("DuplicateText", SqlDbType.VarChar, ParameterDirection.Input, DuplicateText))
        args.Add(ParameterHelper.CreateParameter("LabelClientName", SqlDbType.VarChar, ParameterDirection.Input, LabelClientName))
        args.Add(ParameterHelper.CreateParameter("ManufacturerName", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerName))
        args.Add(ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear))
        args.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))
        args.Add(ParameterHelper.CreateParameter("CheckedInDateTime", SqlDbType.DateTime, ParameterDirection.Input, CheckedInDateTime))
        args.Add(ParameterHelper.CreateParameter("NoOfCaps", SqlDbType.Int, ParameterDirection.Input, NoOfCaps))
        args.Add(ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
        args.Add(ParameterHelper.CreateParameter("ManufacturerSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerSerialNo))
        args.Add(ParameterHelper.CreateParameter("ModuleSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ModuleSerialNo))

        Dim result As ProcResult = New ProcResult() With
                 {
                   .ProcName = "usp_ProcessSalesOrderLine_CheckInDuplicate", ' the sp name
                   .RootName = "SalesOrderLine_CheckInDuplicate",
                   .Parameters = args,
                   .ProcType = ProcType.PROCESS
                 }

        ' The null-conditional call does nothing when no hourglass handler is assigned.
        APSV.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now().Ticks
        _infoMessage = New Text.StringBuilder()
        Try
          ' A failed open becomes an exception, which the general Catch below records on the
          ' result.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw (New Exception(cn.ConnectionError))
          cmd.Connection = cn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' The same id is passed here and to DBWebCacheExpiry.Save below.
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(20510) ' get the query timeout (assign a procId for the call)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(args.ToArray)

          ' Attached before execution so messages raised while the procedure runs are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          ' persist the timeout for subsequent calls
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20510)

          result.Finalise(response, startTicks)

        Catch ex As SqlClient.SqlException
          ' SqlException is caught before Exception because it is more specific, and it goes in
          ' its own Finalise argument slot.
          result.Finalise(response, startTicks, , , ex)
        Catch ex As Exception
          result.Finalise(response, startTicks, , ex)
        Finally
          ' Set in Finally so messages gathered before a failure still reach the caller.
          result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            ' Detached so the connection keeps no handler pointing at this instance after the
            ' call.
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs on success and on failure alike.
          CacheExpiry.ExpireProcessRelatedCache()
          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()
        End Try

        Return result

      Finally
        ' The outer Finally hides the hourglass even when parameter building throws before the
        ' inner block starts.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      ' Each server message goes on its own line.
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
