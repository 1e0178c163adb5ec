' Runs the usp_ProcessClientInvoice_AddInvoiceGroup stored procedure and wraps its outcome in a
' framework ProcResult. Execute builds the parameters and opens a connection from the credentials
' given to the constructor. It captures PRINT output through the InfoMessage handler, reads back
' the output count, and finalises the result on both success and failure. Cleanup in the Finally
' blocks always attaches the messages, expires related cache, closes the connection and hides the
' hourglass.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_AddInvoiceGroup
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As System.Text.StringBuilder
    ''' <summary>
    ''' Per-instance cache list, created empty in the constructor and read by CacheExists.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String

#Region " Constructor "
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        MyBase.New()
        Me.CacheItemList = New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Me.CacheName = "ClientInvoice_AddInvoiceGroup"
        Me._appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " CacheExists "
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the id. Zero matches, and duplicate entries for
            ' the same id, both give False.
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Execute "
    ''' <summary>
    ''' Never throws for database or connection errors. These are recorded in the returned
    ''' ProcResult, and its ReturnValue holds the count the procedure wrote back.
    ''' </summary>
    Public Function Execute(Optional ClientInvoiceCount As Integer? = Nothing, Optional ClientInvoiceGroupID As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
        ' ClientInvoiceCount is sent as InputOutput, so the value passed in goes to the procedure
        ' and the procedure can overwrite it.
        Dim SQLParameters As New List(Of SqlParameter)
        Dim CurrentUserName As String = Nothing
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' Add the parameters
            SQLParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceCount", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceCount))
            SQLParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID))

            ' Create the ProcResult
            Dim procResult As New GALROREN.Common.DAL.Framework.ProcResult With {
                .ProcName = "usp_ProcessClientInvoice_AddInvoiceGroup",
                .RootName = "ClientInvoice_AddInvoiceGroup",
                .Parameters = SQLParameters,
                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
            }

            ' Execute the Stored Procedure
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Using conn As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                ' A new builder for each call, so PRINT text from an earlier Execute is not
                ' carried into this result.
                Me._infoMessage = New System.Text.StringBuilder
                Try
                    ' Open the connection to the database and set up the SqlCommand
                    If conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) = False Then
                        ' A failed open becomes a general Exception, which is caught below and
                        ' recorded in the result rather than escaping.
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessClientInvoice_AddInvoiceGroup)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' Start monitoring for PRINT results
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Execute the Stored Procedure
                    cmd.ExecuteNonQuery()

                    ' Extract the Output/Return values
                    If cmd.Parameters("@ClientInvoiceCount").Value Is DBNull.Value Then
                        ' A database NULL in the output becomes Nothing rather than failing the
                        ' Integer? conversion.
                        procResult.ReturnValue = CType(Nothing, Integer?)
                    Else
                        procResult.ReturnValue = CType(cmd.Parameters("@ClientInvoiceCount").Value, Integer?)
                    End If

                    ' Check for Cache Expiry
                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Desktop callers record the cache expiry in the database; web callers
                        ' skip this step.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21836)
                    End If

                    ' Finalise the Result
                    procResult.Finalise(CurrentUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors go into different argument slots of Finalise,
                    ' keeping them apart in the result.
                    procResult.Finalise(CurrentUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(CurrentUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    procResult.Information = Me._infoMessage
                    ' When OpenConn fails, cmd.Connection was never assigned and the handler was
                    ' never added, so this check skips RemoveHandler.
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Expire any related Cache
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    cmd.Dispose()
                End Try
            End Using

            Return procResult
        Finally
            ' The outer Finally hides the hourglass even when an exception escapes the inner
            ' handling.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each server message, including PRINT output, as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        Me._infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class
End Namespace
