' Runs the stored procedure usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent for
' an optional sales order line and reports the outcome as a ProcResult. Execute opens a connection
' from the credentials given to the constructor. Proc_InfoMessage collects any server info
' messages into a buffer that is reset on each call. Execute then finalises the result with
' whichever exception occurred. Afterwards it always expires process-related cache and closes the
' connection.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ForeignAssetConsignmentClientEmailSent

  Public Class API

#Region " Appdb Credentials "

    ' AppDBCredentials
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

    Private _infoMessage As System.Text.StringBuilder

#Region " Cache Objects "

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ForeignAssetConsignmentClientEmailSent"
    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match and duplicates both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As Framework.CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

    Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal SalesOrderLineID As Integer? = Nothing) As ProcResult
      ' Init
      Dim listParams As List(Of SqlParameter) = New List(Of SqlParameter)
      Dim errMsg As String = Nothing
      APSV.LastActivityDateTime = DateTime.[Now]

      Try
        ' Parameters
        listParams.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

        ' Process Result
        Dim pr As New ProcResult With {
          .ProcName = "usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent",
          .RootName = "SalesOrderLine_ForeignAssetConsignmentClientEmailSent",
          .Parameters = listParams,
          .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
        }

        'Show Hourglass
        APSV.ShowDALHourGlass?.Invoke()

        ' Command
        Dim Conn As New Framework.Connection()
        Dim Cmd As New SqlCommand

        Dim dtStartTicks As Long = DateTime.Now.Ticks

        ' Reset before the handler is attached, so Information holds only the messages from this
        ' run.
        _infoMessage = New System.Text.StringBuilder
        Try
          ' Open Connection
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

          ' Stored Proc Cmd
          Cmd.Connection = Conn.Conn
          Cmd.CommandType = CommandType.StoredProcedure
          Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent)
          Cmd.CommandText = pr.ProcName
          Cmd.Parameters.AddRange(listParams.ToArray)

          ' Connection Info event handler to get select data from Proc
          AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          ' Run Proc
          Cmd.ExecuteNonQuery()

          ' Server side web cache - set expire
          If Not APSV.IsWeb Then
            ' Runs only when not a web host, saving the fixed value 20300 through
            ' DBWebCacheExpiry.
            APSV.DataLayer.DBWebCacheExpiry.Save(20300)
          End If

          ' Complete
          pr.Finalise(errMsg, dtStartTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' SQL errors and other exceptions are passed to Finalise in different argument
          ' positions.
          pr.Finalise(errMsg, dtStartTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception
          pr.Finalise(errMsg, dtStartTicks, Nothing, ex, Nothing, False)

        Finally
          ' Set in Finally so messages gathered before a failure are still returned.
          pr.Information = _infoMessage
          If (Cmd.Connection IsNot Nothing) Then
            ' Detaching the handler before closing keeps the connection from holding a reference
            ' to this API instance.
            RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache() 'Expire any Web Managers and associated cache
          If (Conn IsNot Nothing) Then Conn.CloseConn()
          Conn.Dispose()
        End Try

        ' Returned inside the outer Try, so the hourglass is still hidden after the result is
        ' built.
        Return pr

      Finally
        'Hide Hourglass
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      ' Appends each server message on its own line to the buffer that Execute created for the
      ' current call.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
