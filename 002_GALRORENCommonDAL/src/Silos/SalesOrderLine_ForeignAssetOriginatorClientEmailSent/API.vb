' Runs a processing stored procedure for one sales order line and reports the outcome as a
' ProcResult. Execute builds the single SalesOrderLineID parameter, opens the connection and runs
' the procedure. Proc_InfoMessage gathers SQL Server informational messages into the instance's
' _infoMessage buffer, which is reset at the start of each call and attached to the result at the
' end. Afterwards process-related caches are expired, and outside the web host a cache-expiry
' record is also saved.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetOriginatorClientEmailSent

  Public Class API

#Region " Fields "

#Region " Private  Fields "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Execute replaces this buffer before each run, and Proc_InfoMessage appends to it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

#End Region


#Region " Public  Fields "


    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ForeignAssetOriginatorClientEmailSent"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


#End Region

#End Region

#Region " Methods "


    ''' <summary>
    ''' Connection and database failures are recorded on the returned ProcResult through Finalise
    ''' rather than thrown.
    ''' </summary>
    Public Function Execute(Optional ByVal SalesOrderLineID As Integer? = Nothing) As ProcResult

      Dim paranetersection As New List(Of SqlParameter)
      Dim errMessage As String = Nothing
      Dim result As ProcResult


      APSV.LastActivityDateTime = DateTime.Now()
      Try

        paranetersection.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

        result = New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_ForeignAssetOriginatorClientEmailSent", .RootName = "SalesOrderLine_ForeignAssetOriginatorClientEmailSent", .Parameters = paranetersection, .ProcType = Constants.Enums.ProcType.PROCESS}

        APSV.ShowDALHourGlass?.Invoke()
        Using connection As New GALROREN.Common.DAL.Framework.Connection
          Dim cmd As New SqlCommand
          Dim eventLogID As Long = DateTime.Now.Ticks

          _infoMessage = New Text.StringBuilder
          Try
            ' A failed open is raised here so it reaches the Finalise error path.
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New System.Exception(connection.ConnectionError)
            End If

            cmd.Connection = connection.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ForeignAssetOriginatorClientEmailSent)
            cmd.CommandText = result.ProcName
            cmd.Parameters.AddRange(paranetersection.ToArray)

            ' The handler is attached to the connection, so PRINT output and low-severity messages
            ' from the procedure land in _infoMessage.
            AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

            cmd.ExecuteNonQuery() ' execute the command

            ' Saved only after the procedure completes without error, and only outside the web
            ' host.
            If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20301)
            result.Finalise(errMessage, eventLogID, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            result.Finalise(errMessage, eventLogID, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            result.Finalise(errMessage, eventLogID, Nothing, ex, Nothing, False)
          Finally
            result.Information = _infoMessage

            ' Guarded because a failed open leaves cmd.Connection as Nothing, and in that case the
            ' handler was never added.
            If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

            ' Runs on success and failure alike, so related caches are expired even when the
            ' procedure raised an error.
            CacheExpiry.ExpireProcessRelatedCache()
            connection?.CloseConn()

          End Try

        End Using
        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Each message becomes one line of the text returned as ProcResult.Information.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

#End Region

  End Class

End Namespace
