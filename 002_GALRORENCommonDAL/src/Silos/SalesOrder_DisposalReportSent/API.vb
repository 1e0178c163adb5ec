' Runs the stored procedure usp_ProcessSalesOrder_DisposalReportSent for an optional sales order
' and returns the outcome as a ProcResult. Execute builds the parameter, opens a connection with
' the credentials given to the constructor, and runs the command. While the command runs,
' Proc_InfoMessage collects server info messages into the per-call _infoMessage builder.
' Afterwards Execute finalises the result with any caught exception, expires process-related cache
' and releases the connection and command. The hourglass show and hide calls bracket the work.
Imports GALROREN.Common.DAL.Silos.SalesOrder_DisposalReportSent
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_DisposalReportSent
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_DisposalReportSent"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID, so no match and duplicate IDs
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Overloads Function Execute(
            Optional SalesOrderID As Integer? = Nothing
    ) As GALROREN.Common.DAL.Framework.ProcResult

        '// Declare SQL parameters
        Dim spParams As New List(Of SqlClient.SqlParameter)

        '// Declare error message
        Dim errorMessage As String = Nothing

        '// Refresh APSV LastActivty to current date & time
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' This outer Try makes sure HideDALHourGlass still runs if an exception is thrown before
        ' the inner Try is reached.
        Try
            '// Add procedure parameters
            spParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            '// Create a ProcResult object for our proc
            Dim pResult = New GALROREN.Common.DAL.Framework.ProcResult With
            {
                .ProcName = "usp_ProcessSalesOrder_DisposalReportSent",
                .RootName = "SalesOrder_DisposalReportSent",
                .Parameters = spParams,
                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
            }

            '// Notify APSV DAO API has been initiated
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            '// Setup DB connection
            Dim Connection As New Framework.Connection
            Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand()

            Dim startTicks As Long = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                '// Open connection
                If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' A failed open is raised as a plain Exception, so it is caught by the general
                    ' handler below and reported through Finalise instead of leaving the method.
                    Throw New Exception(Connection.ConnectionError)
                End If

                '// Attach connection to command
                Command.Connection = Connection.Conn

                '// Configure new command
                With Command
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrder_DisposalReportSent)
                    .CommandText = pResult.ProcName
                    .Parameters.AddRange(spParams.ToArray())
                End With

                '// Execute command
                ' Attach the handler before executing so every server info message raised during
                ' the call is collected. The builder is replaced on each call, so it only holds
                ' this call's messages.
                AddHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Command.ExecuteNonQuery()

                '// Update last cache flush date
                If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16654)

                '// Finalise
                pResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                ' SqlException derives from Exception, so this more specific catch must come
                ' before the general one or SQL errors would land in the other Finalise argument
                ' slot.
                pResult.Finalise(errorMessage, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                pResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Set in Finally so messages collected before a failure are still returned with
                ' the result.
                pResult.Information = _infoMessage
                ' Command.Connection stays Nothing when the open fails, so this check avoids a
                ' null reference while detaching the handler.
                If Not Command.Connection Is Nothing Then RemoveHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Cache expiry runs whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not Connection Is Nothing Then Connection.CloseConn()
                Connection.Dispose()
                Command.Dispose()
            End Try

            '// Return ProcResult
            Return pResult

        Finally

            '// Notify APSV DAO hourglass can be hidden
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Each server message is added as its own line. This relies on Execute having created
    ''' _infoMessage before it attached this handler.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
