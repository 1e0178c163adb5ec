' Runs the usp_ProcessDestructionApproval_Commit stored procedure for an optional consignment
' client and returns a ProcResult describing the outcome instead of throwing for database
' failures. Execute opens a connection with the stored credentials and gathers server info
' messages through Proc_InfoMessage into the shared _infoMessage builder. It then finalises the
' result, expires process-related cache and hides the hourglass on both success and failure.
Imports System.Collections.Concurrent
Imports System.Text
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants

Namespace Silos.DestructionApproval_Commit
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DestructionApproval_Commit"
    ''' <summary>
    ''' True only when exactly one cached item has the id, so no match or a duplicate id both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As Framework.CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function Execute(Optional ByVal ConsignmentClientID As Integer? = Nothing) As Framework.ProcResult

        Dim paramList As New List(Of SqlClient.SqlParameter)
        Dim errorMessage As String = Nothing

        ' Activity time is stamped before any work, so even a failed call counts as activity.
        Common.Helpers.APSV.LastActivityDateTime = System.DateTime.Now

        Try
            paramList.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            Dim oProcResult As New Framework.ProcResult With {
                .ProcName = "usp_ProcessDestructionApproval_Commit",
                .RootName = "DestructionApproval_Commit",
                .Parameters = paramList,
                .ProcType = Enums.ProcType.PROCESS
            }

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Using AppConnection As New Framework.Connection(),
                    AppCommand As New SqlClient.SqlCommand
                ' Start ticks are handed to Finalise, which receives them on every outcome path.
                Dim AppStart As Long = System.DateTime.Now.Ticks

                ' A fresh builder per call keeps messages from an earlier execution out of this
                ' result.
                _infoMessage = New StringBuilder
                Try

                    ' A failed open is turned into an exception so the general handler records the
                    ' connection error in the result.
                    If Not AppConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(AppConnection.ConnectionError)
                    End If

                    AppCommand.Connection = AppConnection.Conn
                    AppCommand.CommandType = CommandType.StoredProcedure
                    AppCommand.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDestructionApproval_Commit)
                    AppCommand.CommandText = oProcResult.ProcName
                    AppCommand.Parameters.AddRange(paramList.ToArray)
                    ' Attached before executing so messages raised while the procedure runs are
                    ' captured.
                    AddHandler AppCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    AppCommand.ExecuteNonQuery()
                    ' The cache expiry save runs only outside web mode and only after the
                    ' procedure succeeds.
                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22568)
                    End If
                    oProcResult.Finalise(errorMessage:=errorMessage, startTimer:=AppStart)

                Catch SQLex As SqlClient.SqlException
                    oProcResult.Finalise(errorMessage:=errorMessage, startTimer:=AppStart, sqlException:=SQLex)
                Catch AppEx As Exception
                    oProcResult.Finalise(errorMessage:=errorMessage, startTimer:=AppStart, exception:=AppEx)
                Finally
                    ' Set in Finally so messages gathered before a failure are still returned.
                    oProcResult.Information = _infoMessage
                    If Not AppCommand.Connection Is Nothing Then
                        ' Detaching stops the connection from keeping a reference to this
                        ' instance's handler.
                        RemoveHandler AppCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    CacheExpiry.ExpireProcessRelatedCache()
                    AppConnection?.CloseConn()
                End Try
            End Using

            Return oProcResult
        Finally
            ' Hides the hourglass even when building the parameter or result throws, in which case
            ' the exception reaches the caller.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Each server message is appended on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        Me._infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
