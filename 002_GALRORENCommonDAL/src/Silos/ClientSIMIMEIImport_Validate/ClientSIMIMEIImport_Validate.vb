' Runs usp_ProcessClientSIMIMEIImport_Validate for an optional client and reports the outcome as a
' ProcResult. Execute opens a Connection from the constructor's credentials, sends ClientID as the
' only parameter and runs the procedure without reading rows. Info messages raised by the server
' are appended by Proc_InfoMessage and stored on the result. Unlike the delete procedures, its
' CacheExpiry has no body, so the cache-clearing call at the end of each run changes nothing.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientSIMIMEIImport_Validate
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
#Enable Warning IDE0044 ' Add readonly modifier
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheName As String = "ClientSIMIMEIImport_Validate"
#Enable Warning IDE0044 ' Add readonly modifier

        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' Answers True for exactly one matching CacheItemID, and False for none or for
                ' several.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the ClientSIMIMEIImport_Validateresults API 
        ''' </summary>
        ''' <param name="appDbCredentials">Information required in order to connect to the AppDB</param>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Execute the procedure against the database and return an object containing any returned records and related execution information
        ''' </summary>
        Public Function Execute(Optional ByVal ClientID As Integer? = Nothing) As ProcResult
            Dim procParams As New List(Of SqlClient.SqlParameter)
            Dim procResult As ProcResult
            Dim returnValue As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' The single input parameter, sent even when ClientID is Nothing.
                procParams.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

                procResult = New ProcResult With {.ProcName = "usp_ProcessClientSIMIMEIImport_Validate", .RootName = "ClientSIMIMEIImport_Validate", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' Shown only when a handler is assigned, and always paired with the hide call in
                ' the outer Finally.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection

                Dim cmd As New SqlClient.SqlCommand
                ' Ticks are 100 ns each, and this value is passed to every Finalise branch below.
                Dim procStartTicks As Long = Date.Now().Ticks

                ' A new builder per call keeps earlier runs' messages out of this result.
                _infoMessage = New Text.StringBuilder
                Try
                    'Open the Application Database Connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Converts a failed open into an exception, so it is reported by the
                        ' general Catch.
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientSIMIMEIImport_Validate)
                    cmd.CommandText = procResult.ProcName

                    cmd.Parameters.AddRange(procParams.ToArray)

                    ' Hooked up before execution so that all messages from the procedure reach
                    ' _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(returnValue, procStartTicks)

                Catch sqEx As SqlClient.SqlException
                    ' SQL errors use the fifth Finalise argument, and other exceptions use the
                    ' fourth.
                    procResult.Finalise(returnValue, procStartTicks, , , sqEx)
                Catch ex As Exception
                    procResult.Finalise(returnValue, procStartTicks, , ex)
                Finally
                    ' Filled in Finally so the result keeps any messages gathered before an
                    ' exception.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Skipped when the connection was never assigned to the command.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Still called on every run; for this procedure it clears nothing.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return procResult
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empty, so a validate run leaves every cache list as it was.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
