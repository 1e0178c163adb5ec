' Runs one stored procedure that confirms a service contract, or reverses it when Undo is set, and
' reports the outcome as a ProcResult. Execute builds the two parameters, opens a Connection with
' the stored credentials and hooks Proc_InfoMessage so server messages collect in a per-call
' StringBuilder. Any exception is recorded in the ProcResult and not rethrown. Afterwards the
' messages are attached, the handler is detached, process-related cache is expired and the
' connection is closed. The hourglass shown first is hidden in the outer Finally.
Imports GALROREN.Common.DAL.Constants
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework


Namespace Silos.ServiceContract_Confirm

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Replaced at the start of each Execute call, so Information holds only the messages from
        ''' that call.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServiceContract_Confirm"

        ''' <summary>
        ''' True only when exactly one cached item has the ID; zero matches or duplicate IDs both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ServiceContractID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

            Dim Parameters As New List(Of SqlParameter)
            Dim strSearchValue As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                Parameters.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
                Parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_ProcessServiceContract_Confirm",
                    .RootName = "ServiceContract_Confirm",
                    .Parameters = Parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim dbGateway As New Connection
                Dim sqlCmd As New SqlCommand

                ' Taken before the connection is opened, so the duration Finalise works out
                ' includes connect time.
                Dim startTicks As Long = Date.Now.Ticks

                _infoMessage = New StringBuilder
                Try

                    'Always reinstate custom timeout setting
                    If Not dbGateway.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbGateway.ConnectionError)
                    End If

                    'Add the parameters
                    sqlCmd.Connection = dbGateway.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure through its enum entry, not a single
                    ' fixed value.
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessServiceContract_Confirm)
                    sqlCmd.CommandText = procResult.ProcName
                    sqlCmd.Parameters.AddRange(Parameters.ToArray)

                    'Add the event
                    ' The handler is attached to the connection, not the command, so it is removed
                    ' in Finally before the connection is closed.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCmd.ExecuteNonQuery()

                    'DBWebCacheExpiry is NOT used & needed in a non-web scenario - as in the Desktop app.
                    'In the Web app, DBWebCacheExpiry needs to be cleared (at the Web App entity level) after Saves/Process.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(16441)
                    End If

                    ' Success passes no exception; SQL errors go in the fifth argument and other
                    ' exceptions in the fourth, so callers must inspect the returned ProcResult
                    ' rather than catch anything.
                    procResult.Finalise(strSearchValue, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    procResult.Finalise(strSearchValue, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    procResult.Finalise(strSearchValue, startTicks, Nothing, ex, Nothing, False)

                Finally

                    ' Set in Finally so server messages are returned even when the call failed.
                    procResult.Information = _infoMessage

                    'Remove the event
                    If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Clear cache for related data changed/created in store...
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dbGateway IsNot Nothing Then
                        dbGateway.CloseConn()
                    End If

                    dbGateway.Dispose()

                End Try

                ' Returned inside the outer Try, so the hourglass is hidden only after the result
                ' is complete.
                Return procResult

            Finally
                ' The outer Try has no Catch, so an error while building parameters still hides
                ' the hourglass and then propagates to the caller.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each server message on its own line, in the order the connection raises them.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            Me._infoMessage.AppendLine(e.Message)
        End Sub


    End Class

End Namespace
