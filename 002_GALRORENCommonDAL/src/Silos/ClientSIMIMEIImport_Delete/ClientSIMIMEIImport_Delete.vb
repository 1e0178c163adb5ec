' Runs the stored procedure usp_ProcessClientSIMIMEIImport_Delete for an optional client and
' returns a ProcResult describing the run. Execute builds the single ClientID parameter, opens a
' Connection with the stored credentials and runs the procedure without reading rows. Server info
' messages reach Proc_InfoMessage and collect in a builder that is attached to the result.
' Whatever the outcome, CacheExpiry then empties the cache lists of three other data-layer
' objects, so entries they held from before this run are dropped.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientSIMIMEIImport_Delete
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
#Enable Warning IDE0044 ' Add readonly modifier
#Disable Warning IDE0044 ' Add readonly modifier
        Friend Property CacheName As String = "ClientSIMIMEIImport_Delete"
#Enable Warning IDE0044 ' Add readonly modifier

        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' True only when exactly one cached item has this id; no match, or the same id
                ' stored twice, gives False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the ClientSIMIMEIImport_Deleteresults API 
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
                ' ClientID is passed on as given, including Nothing when the caller omits it, and
                ' it is the only parameter sent.
                procParams.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

                procResult = New ProcResult With {.ProcName = "usp_ProcessClientSIMIMEIImport_Delete", .RootName = "ClientSIMIMEIImport_Delete", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' The null-conditional call does nothing when no hourglass handler is set, and the
                ' outer Finally hides it again even if a later step throws.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection

                Dim cmd As New SqlClient.SqlCommand
                ' Start time in ticks of 100 nanoseconds (10,000,000 per second), taken before the
                ' connection opens and passed to whichever Finalise call runs.
                Dim procStartTicks As Long = Date.Now().Ticks

                ' A fresh builder for each call, so the result carries only the messages raised
                ' during this run.
                _infoMessage = New Text.StringBuilder
                Try
                    'Open the Application Database Connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an ordinary exception that the general Catch hands
                        ' to Finalise, and because cmd.Connection is still unset at that point,
                        ' the handler removal in Finally is skipped.
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientSIMIMEIImport_Delete)
                    cmd.CommandText = procResult.ProcName

                    cmd.Parameters.AddRange(procParams.ToArray)

                    ' Attached before the procedure runs so that messages it raises while
                    ' executing are captured.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(returnValue, procStartTicks)

                Catch sqEx As SqlClient.SqlException
                    ' SQL errors go to Finalise in the fifth argument slot, and other exceptions
                    ' go in the fourth.
                    procResult.Finalise(returnValue, procStartTicks, , , sqEx)
                Catch ex As Exception
                    procResult.Finalise(returnValue, procStartTicks, , ex)
                Finally
                    ' Set in Finally so that messages collected before a failure are still
                    ' returned with the result.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and failure alike, so the related caches are emptied even
                    ' when the procedure errors.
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

        ''' <summary>
        ''' Appends each server message on its own line to the builder created by the current
        ''' Execute call.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Names the cache lists that this procedure makes out of date.
    ''' </summary>
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI_InvalidImport.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI_ValidImport.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
