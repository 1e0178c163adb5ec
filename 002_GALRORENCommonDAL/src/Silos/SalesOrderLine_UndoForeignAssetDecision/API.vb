' Runs the stored procedure usp_ProcessSalesOrderLine_UndoForeignAssetDecision for an optional
' sales order line id and returns a ProcResult describing the outcome. Execute builds the
' parameter, opens a connection with the stored credentials and hooks Proc_InfoMessage so server
' messages collect in _infoMessage. That text is copied into the result once the call ends. Errors
' are handed to Finalise rather than thrown, and process-related cache is expired whether or not
' the call succeeds.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_UndoForeignAssetDecision


Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Recreated on each Execute call and filled only by Proc_InfoMessage while that call runs.
  ''' </summary>
  Private _infoMessage As StringBuilder

#Region " Constructors "

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Properties"

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_UndoForeignAssetDecision"

#End Region

#Region "CacheExists"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the id, so zero matches and duplicate matches
      ' both give False.
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Execute "

  Public Function Execute(
      Optional SalesOrderLineID As Integer? = Nothing
    )  As ProcResult

    Dim parameterList As New List(Of SqlParameter)
    Dim userName As String = Nothing
    Dim result As ProcResult

    APSV.LastActivityDateTime = Date.Now

    Try
      parameterList.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

      result = New ProcResult With
                   {
                     .ProcName = "usp_ProcessSalesOrderLine_UndoForeignAssetDecision",
                     .RootName = "SalesOrderLine_UndoForeignAssetDecision",
                     .Parameters = parameterList,
                     .ProcType = Enums.ProcType.PROCESS
                   }

      APSV.ShowDALHourGlass?.Invoke()
      Using conn As New Connection
        Dim sqlCmd As New SqlCommand
        Dim dateTicks As Long = Date.Now.Ticks 'used for logging start time
        _infoMessage = New StringBuilder
        Try
          ' A failed open becomes an exception so the general catch records conn.ConnectionError
          ' in the result.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          sqlCmd.Connection = conn.Conn
          sqlCmd.CommandType = CommandType.StoredProcedure
          sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_UndoForeignAssetDecision)
          sqlCmd.CommandText = result.ProcName
          sqlCmd.Parameters.AddRange(parameterList.ToArray)

          ' Hooked before execution so messages raised while the procedure runs are captured.
          AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          sqlCmd.ExecuteNonQuery()

          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(21337)
          End If

          ' On success no exception is passed, while the two catches place the SqlException and
          ' other exceptions in different argument positions.
          result.Finalise(userName, dateTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          result.Finalise(userName, dateTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception
          result.Finalise(userName, dateTicks, Nothing, ex, Nothing, False)

        Finally
          result.Information = _infoMessage
          ' Detaching stops this connection from calling back into the instance after the call.
          If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          CacheExpiry.ExpireProcessRelatedCache()
          conn?.CloseConn()

        End Try

      End Using

      Return result

    Finally
      ' Runs even if building the parameter or result throws, so the hourglass is always hidden.
      APSV.HideDALHourGlass?.Invoke()

    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

End Class

End Namespace
