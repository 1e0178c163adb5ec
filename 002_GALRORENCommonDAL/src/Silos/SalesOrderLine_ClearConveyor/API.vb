' Runs the parameterless stored procedure usp_ProcessSalesOrderLine_ClearConveyor against the
' database given by the constructor's credentials and returns the outcome as a ProcResult. Execute
' opens a connection and attaches Proc_InfoMessage so server messages collect in _infoMessage,
' then runs the procedure. Failures are recorded in the result instead of being thrown. Cleanup
' always detaches the handler, expires process-related cache and closes the connection.
Option Strict On
Option Explicit On
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Namespace Silos.SalesOrderLine_ClearConveyor
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

#Region " Cache "

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ClearConveyor"

    Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True only when exactly one cached item has this id, so two items sharing an id give
            ' False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim values As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            Dim pr As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_ClearConveyor",
                                            .RootName = "SalesOrderLine_ClearConveyor",
                                            .Parameters = parameters,
                                            .ProcType = Enums.ProcType.PROCESS}
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn = New Connection
            Dim cmd = New SqlCommand
            Dim t = DateTime.Now.Ticks

            ' Reset on each call so Information holds only this run's messages, and created before
            ' the handler that appends to it is attached.
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open becomes an exception so the general catch records ConnectionError
                ' in the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_ClearConveyor)
                cmd.CommandText = pr.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22109)

                pr.Finalise(values, t)

            Catch ex As SqlException
                ' Exceptions are not rethrown, so callers must inspect the returned ProcResult for
                ' errors.
                pr.Finalise(values, t, sqlException:=ex)
            Catch ex As Exception
                pr.Finalise(values, t, exception:=ex)
            Finally
                pr.Information = _infoMessage
                ' cmd.Connection is still Nothing when opening failed before it was assigned, so
                ' this check avoids detaching from nothing.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' clear related cache
                CacheExpiry.ExpireProcessRelatedCache()

                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try


            Return pr

        Finally
            ' The outer Finally hides the hourglass even when setup before the inner Try throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function


    ''' <summary>
    ''' Appends each server message raised on the connection as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        Me._infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
