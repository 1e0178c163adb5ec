' Runs usp_ProcessClientSIMIMEIImport_DeleteInvalid for an optional client and wraps the outcome
' in a ProcResult. Execute sends ClientID as its only parameter over a Connection opened from the
' credentials given to the constructor, and it reads no rows back. While the procedure runs, the
' server's info messages are gathered by Proc_InfoMessage into the result's Information. After
' every run, successful or not, CacheExpiry clears the same three cache lists that the full delete
' clears.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientSIMIMEIImport_DeleteInvalid
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
#Enable Warning IDE0044 ' Add readonly modifier
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheName As String = "ClientSIMIMEIImport_DeleteInvalid"
#Enable Warning IDE0044 ' Add readonly modifier

        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' Counts matches and compares with one, so an empty list or a duplicated id both
                ' answer False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the ClientSIMIMEIImport_DeleteInvalidresults API 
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
            ' Updated at the start of every call, before any parameter or connection work.
            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' Nothing is accepted here when no client is given, and CreateParameter receives
                ' it unchanged.
                procParams.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

                procResult = New ProcResult With {.ProcName = "usp_ProcessClientSIMIMEIImport_DeleteInvalid", .RootName = "ClientSIMIMEIImport_DeleteInvalid", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection

                Dim cmd As New SqlClient.SqlCommand
                ' Taken before the connection is opened; at 10,000,000 ticks per second, a 250 ms
                ' run spans 2,500,000 ticks.
                Dim procStartTicks As Long = Date.Now().Ticks

                ' Replaced on each call, and the handler writes to whichever builder the field
                ' holds at that moment.
                _infoMessage = New Text.StringBuilder
                Try
                    'Open the Application Database Connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Throwing here routes a connection failure through the same Finalise path
                        ' as any other exception.
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientSIMIMEIImport_DeleteInvalid)
                    cmd.CommandText = procResult.ProcName

                    cmd.Parameters.AddRange(procParams.ToArray)

                    ' Must be attached before ExecuteNonQuery, or messages raised during execution
                    ' would be missed.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(returnValue, procStartTicks)

                Catch sqEx As SqlClient.SqlException
                    ' The SqlException is passed to Finalise in a separate slot from the general
                    ' exception below.
                    procResult.Finalise(returnValue, procStartTicks, , , sqEx)
                Catch ex As Exception
                    procResult.Finalise(returnValue, procStartTicks, , ex)
                Finally
                    ' Assigned in Finally, so partial messages survive an error.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Guarded because cmd.Connection stays Nothing when the open failed before
                        ' it was assigned.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Clears the dependent caches whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try
            Finally
                ' The outer Finally hides the hourglass even if building the parameter or result
                ' throws first.
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return procResult
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI_InvalidImport.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI_ValidImport.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
