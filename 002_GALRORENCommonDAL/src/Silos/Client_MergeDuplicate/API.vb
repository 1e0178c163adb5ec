' Runs usp_ProcessClient_MergeDuplicate with a ClientID and a NewClientID and reports the outcome
' as a ProcResult. Execute opens a connection, subscribes Proc_InfoMessage to gather server
' messages into _infoMessage, executes the proc and reads ClientID back as ReturnValue. Its
' Finally attaches the gathered messages, detaches the handler, calls
' CacheExpiry.ExpireProcessRelatedCache and closes the connection whether the call succeeded or
' failed.
Imports GALROREN.Common.DAL.Framework.CacheItem
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Client_MergeDuplicate
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage during it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Client_MergeDuplicate"
    ''' <summary>
    ''' Same rule as Client_List: True only when exactly one entry has the id.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where( _
                Function(item)
                    Return item.CacheItemID = id
                End Function).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute(Optional ByVal ClientID As Integer? = Nothing, Optional ByVal NewClientID As Integer? = Nothing) As DAL.Framework.ProcResult

        Dim SQLParams As List(Of Microsoft.Data.SqlClient.SqlParameter) = New List(Of Microsoft.Data.SqlClient.SqlParameter)

        Dim ErrorString As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput so the proc can write ClientID back for reading after execution.
            SQLParams.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
            SQLParams.Add(ParameterHelper.CreateParameter("NewClientID", SqlDbType.Int, ParameterDirection.Input, NewClientID))

            Dim result As New DAL.Framework.ProcResult With
            {
                .ProcName = "usp_ProcessClient_MergeDuplicate",
                .RootName = "Client_MergeDuplicate",
                .Parameters = SQLParams,
                .ProcType = DAL.Constants.Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim dbLayer As DAL.Framework.Connection = New DAL.Framework.Connection
            Dim procCmd As Microsoft.Data.SqlClient.SqlCommand = New Microsoft.Data.SqlClient.SqlCommand

            Dim startedTicks As Long = DateTime.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try

                ' Throwing here sends the failure through the generic Catch; procCmd.Connection is
                ' then still Nothing, which is why the Finally checks it before RemoveHandler.
                If Not dbLayer.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbLayer.ConnectionError)

                procCmd.Connection = dbLayer.Conn
                procCmd.CommandType = CommandType.StoredProcedure
                procCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessClient_MergeDuplicate)
                procCmd.CommandText = result.ProcName
                procCmd.Parameters.AddRange(SQLParams.ToArray)
                AddHandler procCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                procCmd.ExecuteNonQuery()

                ' A DBNull output becomes Nothing instead of failing the Integer? conversion.
                result.ReturnValue = If(procCmd.Parameters.Item("@ClientID").Value Is DBNull.Value, Nothing, CType(procCmd.Parameters.Item("@ClientID").Value, Integer?))

                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(19335)
                End If

                result.Finalise(ErrorString, startedTicks)


            Catch sqlex As Microsoft.Data.SqlClient.SqlException

                result.Finalise(ErrorString, startedTicks, sqlException:=sqlex)

            Catch ex As Exception

                result.Finalise(ErrorString, startedTicks, exception:=ex)

            Finally
                ' Set in Finally so messages gathered before a failure are still returned.
                result.Information = _infoMessage
                If procCmd.Connection IsNot Nothing Then
                    RemoveHandler procCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs after success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()
                If dbLayer IsNot Nothing Then
                    dbLayer.CloseConn()
                End If
                dbLayer.Dispose()
            End Try

            Return result

        Finally

            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function
    ''' <summary>
    ''' Each server info message becomes one line of _infoMessage, which Execute creates before
    ''' subscribing this handler.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub
End Class
End Namespace
