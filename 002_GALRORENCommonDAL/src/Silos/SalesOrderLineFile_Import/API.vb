' Runs the usp_ProcessSalesOrderLineFile_Import stored procedure without parameters and reports
' the outcome in a ProcResult instead of throwing. Execute opens a connection from the stored
' credentials and collects server messages through Proc_InfoMessage while the command runs. It
' then finalises the result with any SQL or general exception and expires the related cache.
' CacheExists checks an in-memory list of cache items by ID.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.DAL.Constants.Enums
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLineFile_Import
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLineFile_Import"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
      Dim sqlParameters As New List(Of SqlClient.SqlParameter)
      Dim id As String = Nothing
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try
        Dim procResult As New ProcResult
        procResult.ProcName = "usp_ProcessSalesOrderLineFile_Import"
        procResult.RootName = "SalesOrderLineFile_Import"
        procResult.Parameters = sqlParameters
        procResult.ProcType = ProcType.PROCESS

        ' show the hourglass if provided
        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim ticks As Long = System.DateTime.Now.Ticks
        _infoMessage = New System.Text.StringBuilder()
        Try
          If Not conn.OpenConn(
          _appDbCredentials.Server,
          _appDbCredentials.Database,
          _appDbCredentials.UserName,
          _appDbCredentials.Password
        ) Then

            ' A failed open becomes an exception, so the catch blocks below record it in the
            ' result.
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLineFile_Import)

          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(sqlParameters.ToArray())

          ' Hooked before execution so that PRINT and low-severity messages from the procedure are
          ' collected in _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          If Not GALROREN.Common.Helpers.APSV.IsWeb Then
            ' null out the WebLastProcessID for this queryid
            GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19821)
          End If

          procResult.Finalise(id, ticks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          ' SQL errors and other errors go to separate Finalise arguments, so callers can tell a
          ' database failure from any other failure.
          procResult.Finalise(id, ticks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          procResult.Finalise(id, ticks, Nothing, ex, Nothing, False)
        Finally
          ' Runs in Finally, so the collected messages are returned even when the procedure
          ' failed.
          procResult.Information = _infoMessage

          ' cmd.Connection is still unset if opening the connection threw, which is why it is
          ' checked.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Cache expiry runs whether or not the procedure succeeded.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return procResult
      Finally
        ' hide the hourglass if provided
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' True only when exactly one item has the ID; no match or duplicate matches give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      ' Each server message goes on its own line; the builder is replaced at the start of every
      ' Execute.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
