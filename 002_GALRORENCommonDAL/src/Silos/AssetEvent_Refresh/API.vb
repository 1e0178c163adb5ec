' Runs a parameterless refresh stored procedure for asset events and returns the outcome as a
' ProcResult, along with any informational messages the server emits during the run. Execute opens
' a connection and attaches Proc_InfoMessage to collect messages into a buffer created for each
' call. It then executes the procedure and records success, or the caught error, through Finalise.
' Whether or not the call failed, it then detaches the handler, triggers process-related cache
' expiry and closes the connection.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data

Namespace Silos.AssetEvent_Refresh

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute, so the returned ProcResult keeps the buffer from its
    ''' own run.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetEvent_Refresh"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; no match and duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function Execute(Optional OverrideQueryTimeout As Int32? = Nothing) As ProcResult

        '**** Variables

        Dim sqlParams As New List(Of SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' The outer Try makes sure the busy cursor shown below is hidden even if an exception
        ' escapes.
        Try
            Dim ProcRet As New ProcResult With {
                    .ProcName = "usp_ProcessAssetEvent_Refresh",
                    .RootName = "AssetEvent_Refresh",
                    .Parameters = sqlParams,
                    .ProcType = ProcType.PROCESS
                }

            '**** Procedure

            '' Show busy cursor
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke
            With New Connection
                Dim sqlComm As New SqlClient.SqlCommand
                Dim start As Long = Date.Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Thrown into the general catch so a connection failure is reported
                        ' through the ProcResult instead of reaching the caller.
                        Throw New Exception(.ConnectionError)
                    End If

                    sqlComm.Connection = .Conn
                    With sqlComm
                        .CommandType = CommandType.StoredProcedure
                        ' A caller-supplied timeout wins, otherwise the configured value for this
                        ' procedure is used; for example, passing 30 gives 30 seconds whatever the
                        ' configuration holds.
                        .CommandTimeout = If(OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAssetEvent_Refresh))
                        .CommandText = ProcRet.ProcName
                        .Parameters.AddRange(sqlParams.ToArray)
                        ' Attached before execution so messages raised while the procedure runs
                        ' are appended to the buffer.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                        .ExecuteNonQuery()
                    End With

                    ProcRet.Finalise(ErrorMsg, start)

                Catch sqlException As SqlClient.SqlException
                    ProcRet.Finalise(ErrorMsg, start, sqlException:=sqlException)
                Catch ex As Exception
                    ProcRet.Finalise(ErrorMsg, start, exception:=ex)
                Finally
                    ProcRet.Information = _infoMessage
                    ' Connection is still Nothing if opening failed, because it is assigned only
                    ' after OpenConn succeeds; detaching keeps later messages on this connection
                    ' out of the buffer.
                    If sqlComm.Connection IsNot Nothing Then
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and on failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()
                    .CloseConn()
                    .Dispose()
                End Try
            End With

            '' Return result
            Return ProcRet

        Finally

            '' Hide busy cursor
            Common.Helpers.APSV.HideDALHourGlass?.Invoke

        End Try

    End Function

#Region "Proc info message capture"

    Private Sub Proc_InfoMessage(ByVal sender As Object,
                                 ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _InfoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class

End Namespace
