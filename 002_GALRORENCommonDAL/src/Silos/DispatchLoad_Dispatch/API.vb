' Runs usp_ProcessDispatchLoad_Dispatch for one dispatch load and returns a ProcResult describing
' the outcome. It follows the same sequence as the cancel call: build the DispatchLoadID
' parameter, open a connection, execute as a non-query while gathering server messages, then
' attach messages, detach the handler, clear caches and close. There is one extra step after a
' successful execution: outside the web context it saves a fixed number through DBWebCacheExpiry.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchLoad_Dispatch
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    ''' <summary>
    ''' Exactly one matching CacheItemID gives True; none or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchLoad_Dispatch"

    Public Sub New(appDbCredentials As AppDBCredentials)

        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Exceptions never escape this function's inner Try; they are recorded in the returned
    ''' ProcResult through Finalise.
    ''' </summary>
    Public Function [Execute](Optional DispatchLoadID As Integer? = Nothing) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing
        APSV.LastActivityDateTime = Date.Now


        Try

            sqlParameters.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessDispatchLoad_Dispatch",
                .RootName = "DispatchLoad_Dispatch",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()


            Dim conn As New Connection
            Dim command As New SqlCommand

            ' Start ticks are taken before connecting, so the reported duration covers connection
            ' and execution.
            Dim start As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try

                ' A False return becomes an Exception carrying ConnectionError, which the general
                ' Catch passes to Finalise.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                With command
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDispatchLoad_Dispatch)

                    .CommandText = result.ProcName
                    .Parameters.AddRange(sqlParameters.ToArray)

                    ' Must come before ExecuteNonQuery for messages raised during execution to be
                    ' captured.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    .ExecuteNonQuery()

                    ' Runs only when ExecuteNonQuery returned without throwing and IsWeb is False.
                    ' If Save throws, the result is finalised as a failure even though the
                    ' procedure has already run.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20633)
                    result.Finalise(errorMessage, start, Nothing, Nothing, Nothing, False)

                End With

            Catch ex As SqlException
                result.Finalise(errorMessage, start, Nothing, Nothing, ex, False)

            Catch ex As Exception
                result.Finalise(errorMessage, start, Nothing, ex, Nothing, False)

            Finally

                result.Information = _infoMessage

                ' Guards the case where OpenConn failed and Connection was never assigned.
                If command.Connection IsNot Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs in every outcome, so caches are cleared whether or not the dispatch
                ' succeeded.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return result


        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each server message as a separate line of _infoMessage.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

End Class
End Namespace
