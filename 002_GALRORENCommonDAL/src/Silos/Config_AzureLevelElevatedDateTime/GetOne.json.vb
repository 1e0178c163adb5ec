' Runs a stored procedure that processes the elevated date-time configuration and passes it a
' single IsElevated bit. It returns a ProcResult that holds the timing, any error and the server's
' info messages. Execute opens a connection from the stored credentials and attaches an
' InfoMessage handler that writes into a builder shared with Proc_InfoMessage. It then runs the
' procedure as a non-query. The finally block detaches the handler, expires process-related cache
' and closes the connection. The class also holds a cache item list and a lookup by ID.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Config_AzureLevelElevatedDateTime
    Public Class API

#Region "Constants and Variables"

        ''' <summary>
        ''' Supplies the server, database, user name and password for each connection that Execute
        ''' opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Replaced with a new builder on each Execute call; Proc_InfoMessage appends to it, and
        ''' the finally block hands it to the result.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Properties "

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Config_AzureLevelElevatedDateTime"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so no match and duplicate
                ' matches both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Errors are not rethrown; they are recorded on the returned ProcResult through Finalise.
        ''' </summary>
        Public Function Execute(Optional IsElevated As Boolean = False) As ProcResult
            Dim args As New List(Of SqlParameter)
            Dim CallingUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                args.Add(ParameterHelper.CreateParameter("IsElevated", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsElevated))

                Dim proc As New ProcResult With {
                    .ProcName = "usp_System_ProcessConfig_AzureLevelElevatedDateTime",
                    .RootName = "Config_AzureLevelElevatedDateTime",
                    .Parameters = args,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim dal As New Framework.Connection
                Dim sqlComm As New SqlCommand
                Dim startTicks As Long = Date.Now().Ticks

                _infoMessage = New StringBuilder
                Try
                    'Open a Connection
                    If Not dal.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then Throw New Exception(dal.ConnectionError)

                    sqlComm.Connection = dal.Conn
                    sqlComm.CommandType = Data.CommandType.StoredProcedure
                    sqlComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_AzureLevelElevatedDateTime)
                    sqlComm.CommandText = proc.ProcName
                    sqlComm.Parameters.AddRange(args.ToArray())

                    ' Attached before the procedure runs so that server messages raised during
                    ' execution are collected; it is detached again in the finally block.
                    AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Run the proc
                    sqlComm.ExecuteNonQuery()

                    'Expire DBWebCache.  Don't Warm the resilient cache but expire it
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21956)

                    'Finalise stats
                    proc.Finalise(CallingUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other exceptions go into different Finalise arguments, so
                    ' callers can tell them apart.
                    proc.Finalise(CallingUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    proc.Finalise(CallingUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Set in the finally block so that messages gathered before a failure still
                    ' reach the caller.
                    proc.Information = _infoMessage
                    If sqlComm.Connection IsNot Nothing Then RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dal IsNot Nothing Then dal.CloseConn()
                    dal.Dispose()
                End Try

                Return proc
            Finally
                ' Hidden in the outer finally so the indicator is cleared even if parameter setup
                ' or connection cleanup throws.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
