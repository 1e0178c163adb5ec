' Runs the stored procedure usp_System_ProcessConfig_SetIsDeploymentInProgress with no parameters
' and reports the outcome as a ProcResult. Execute opens a connection from the stored credentials
' and hooks Proc_InfoMessage so server messages collect in a builder for that call. It records
' timing and any caught exception in the result instead of rethrowing. It then unhooks the
' handler, expires process-related cache and closes the connection.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.Config_SetIsDeploymentInProgress

    Partial Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of every Execute call; Proc_InfoMessage appends to whichever
        ''' builder is current.
        ''' </summary>
        Private _infoMessage As StringBuilder


#Region "Caching Code"

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_SetIsDeploymentInProgress"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the id, so both a missing id and a
                ' duplicated id give False.
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult

            Dim result As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim errorMessage As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                result = New ProcResult With {.ProcName = "usp_System_ProcessConfig_SetIsDeploymentInProgress",
                                              .RootName = "Config_SetIsDeploymentInProgress",
                                              .Parameters = parameters,
                                              .ProcType = Enums.ProcType.PROCESS}


                APSV.ShowDALHourGlass?.Invoke()

                Dim _con As New Framework.Connection
                Dim _cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                _infoMessage = New StringBuilder
                Try

                    ' Turning the failed open into an exception lets the general catch below
                    ' record ConnectionError in the result.
                    If Not _con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_con.ConnectionError)

                    _cmd.Connection = _con.Conn
                    _cmd.CommandType = CommandType.StoredProcedure
                    _cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_ProcessConfig_SetIsDeploymentInProgress)
                    _cmd.CommandText = result.ProcName

                    _cmd.Parameters.AddRange(parameters.ToArray)

                    AddHandler _cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    _cmd.ExecuteNonQuery()
                    If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16109)

                    result.Finalise(errorMessage, startTicks)

                Catch sqlEx As SqlException
                    ' SqlException is caught first so it goes into its own argument slot of
                    ' Finalise; the next catch takes every other exception.
                    result.Finalise(errorMessage, startTicks, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(errorMessage, startTicks, , ex)

                Finally
                    ' Set in Finally so messages gathered before a failure still reach the caller.
                    result.Information = _infoMessage

                    ' The connection is attached only after OpenConn succeeds, so after a failed
                    ' open this is Nothing and the handler was never added.
                    If _cmd.Connection IsNot Nothing Then
                        RemoveHandler _cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    Call CacheExpiry.ExpireProcessRelatedCache()
                    _con?.CloseConn()
                    _con.Dispose()
                End Try
                Return result

            Finally
                ' The hourglass is hidden even when an exception escapes the inner block.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Raised during ExecuteNonQuery; each server message is added as its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


    End Class


End Namespace
