' Runs the client-invoice refresh stored procedure and reports failures of the database work
' through the returned ProcResult instead of throwing them. Execute opens a connection from the
' credentials given to the constructor and attaches Proc_InfoMessage, so server informational
' messages collect in a StringBuilder. It runs the procedure with no parameters and, on a non-web
' host, records a web cache expiry. Whatever the outcome, the inner Finally attaches the messages
' to the result, detaches the handler, expires process-related cache and closes the connection.
' The outer Finally hides the hourglass shown at the start.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_Refresh

  Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

#Region "Internal Properties"

    Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "ClientInvoice_Refresh"

#End Region

    ''' <summary>
    ''' Replaced at the start of every Execute, so each result carries only the messages raised
    ''' during that call.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

    ''' <summary>
    ''' True only when exactly one item has the id; no match and a duplicate id both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' OverrideQueryTimeout, when given, replaces the configured timeout for this procedure:
    ''' Execute(600) sets CommandTimeout to 600 seconds, and Execute() uses the DataLayer value.
    ''' </summary>
    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
      Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      Dim ErrorMessage As String = Nothing

      '*** Last activity 
      APSV.LastActivityDateTime = Date.Now

      Try
        'Default properties
        Dim Result As New GALROREN.Common.DAL.Framework.ProcResult With {
          .ProcName = "usp_ProcessClientInvoice_Refresh",
          .RootName = "ClientInvoice_Refresh",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }
        ' Holds the start time in ticks, not a duration; Finalise receives this starting value.
        Dim TimeTaken As Long

        'Show hourglass
        APSV.ShowDALHourGlass?.Invoke()

        'Create Data Connection
        Dim conn As New GALROREN.Common.DAL.Framework.Connection
        Dim cmd As New Microsoft.Data.SqlClient.SqlCommand

        '*** TimeTaken: Start Stopwatch
        TimeTaken = Date.Now.Ticks

        'Info Messages
        _infoMessage = New System.Text.StringBuilder

        Try
          'Open Connection
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          'Execute query
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoice_Refresh))
          cmd.CommandText = Result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached before ExecuteNonQuery so messages raised while the procedure runs are
          ' captured, and removed in Finally so the connection keeps no handler to this instance.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()


          '*** Update the Web Cache Expiry DB table
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(21688)
          End If

          'Housekeeping: Refresh data and manage current Cache
          Result.Finalise(ErrorMessage, TimeTaken, Nothing, Nothing, Nothing, False)

        Catch sqlEx As Microsoft.Data.SqlClient.SqlException
          ' SQL errors and other errors go to different Finalise arguments and are not rethrown,
          ' so the caller must inspect the returned Result.
          Result.Finalise(ErrorMessage, TimeTaken, Nothing, Nothing, sqlEx, False)

        Catch ex As Exception
          Result.Finalise(ErrorMessage, TimeTaken, Nothing, ex, Nothing, False)

        Finally

          Result.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          'Expire any Cache items
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try
        Return Result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
