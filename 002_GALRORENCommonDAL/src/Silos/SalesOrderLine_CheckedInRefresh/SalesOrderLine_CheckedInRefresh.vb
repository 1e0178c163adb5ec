' Runs the processing procedure usp_ProcessSalesOrderLine_CheckedInRefresh with no parameters and
' returns a ProcResult. Informational messages from the server are collected during the call, and
' afterwards the cache of the SalesOrderLine_ProcessingCheckedInList silo is emptied. Execute
' resets the message buffer, wires Proc_InfoMessage to the connection, runs the procedure, and
' then always stores the messages, unhooks the handler, clears that cache and closes the
' connection, whether or not the call succeeded.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers


Namespace Silos.SalesOrderLine_CheckedInRefresh


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute and filled by Proc_InfoMessage
        ''' during that call.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_CheckedInRefresh"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' If(OverrideQueryTimeout, ...) uses the override when it has a value: passing 600 gives a
        ''' 600-second timeout, and passing nothing uses the configured timeout for this procedure.
        ''' </summary>
        Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            ' The procedure takes no arguments; this same empty list is recorded on the result.
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim webUser As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try
                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessSalesOrderLine_CheckedInRefresh",
                    .RootName = "SalesOrderLine_CheckedInRefresh",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke
                Dim DALConn As New Framework.Connection
                Dim sqlCmd As New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try

                    If Not DALConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DALConn.ConnectionError)
                    End If

                    sqlCmd.Connection = DALConn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_CheckedInRefresh))
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached before the procedure runs so that messages raised by the server
                    ' during execution reach Proc_InfoMessage.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()

                    result.Finalise(webUser, startTicks)

                Catch ex As SqlException
                    result.Finalise(webUser, startTicks, , , ex)
                Catch ex As Exception
                    result.Finalise(webUser, startTicks, , ex)
                Finally

                    ' Set in Finally so that messages collected before a failure are still
                    ' returned with the error.
                    result.Information = _infoMessage
                    ' Detached so that later messages on this connection no longer go into this
                    ' instance's builder.
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Cleared on success and on failure alike, so the next read of the processing
                    ' list goes back to the database.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If DALConn IsNot Nothing Then
                        DALConn.CloseConn()
                    End If

                    DALConn.Dispose()

                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try

        End Function

        ''' <summary>
        ''' Each server message is added on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class


    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every entry of that silo's cache, whatever filters it was loaded with.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.SalesOrderLine_ProcessingCheckedInList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
