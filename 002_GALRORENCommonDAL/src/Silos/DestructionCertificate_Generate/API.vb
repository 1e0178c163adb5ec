' Runs a parameterless stored procedure on a new SQL connection and returns its outcome, timing
' and server info messages in a ProcResult. Execute opens the connection with the credentials
' given at construction and attaches Proc_InfoMessage so that messages collect in _infoMessage.
' Whatever happens, it then clears process-related cache and closes the connection. Errors are not
' rethrown; they go to ProcResult.Finalise, so callers must check the returned object.
Imports System
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_Generate
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage, so it holds only the
    ''' latest call's messages.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DestructionCertificate_Generate"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id; no match or a duplicated id both
            ' give false.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function Execute(Optional OverrideQueryTimeout As Int32? = Nothing) As ProcResult

        Dim sqlParams As New List(Of SqlParameter)
        Dim xmlParams As String = Nothing

        ' Set before any work, so it updates even when the connection later fails.
        APSV.LastActivityDateTime = DateTime.Now

        Try
            Dim ProcResult As ProcResult = New ProcResult With {.ProcName = "usp_ProcessDestructionCertificate_Generate",
                                     .RootName = "DestructionCertificate_Generate",
                                     .Parameters = sqlParams,
                                     .ProcType = Constants.Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim Connection As New DAL.Framework.Connection
            Dim cmd As SqlCommand = New SqlCommand
            ' Start ticks passed to Finalise so the result can report elapsed time.
            Dim t1 As Long = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try

                ' A failed open throws with the connection's error text, which the catches below
                ' turn into a failed ProcResult.
                If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                cmd.Connection = Connection.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' A supplied timeout, even zero, overrides the configured per-procedure value.
                cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.GetValueOrDefault(), APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDestructionCertificate_Generate))
                cmd.CommandText = ProcResult.ProcName
                cmd.Parameters.AddRange(sqlParams.ToArray)

                ' Attached before ExecuteNonQuery so that messages the server raises during the
                ' call reach _infoMessage.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                If APSV.IsWeb = False Then
                    'Save the expiry time for the web to reference (master table does not exist on web server)
                    APSV.DataLayer.DBWebCacheExpiry.Save(19104)
                End If


                ProcResult.Finalise(xmlParams, t1, Nothing, Nothing, Nothing, False)

            Catch sqlCon As SqlException
                ' SqlException is caught first so Finalise gets it in its own argument slot.
                ProcResult.Finalise(xmlParams, t1, Nothing, Nothing, sqlCon, False)
            Catch ex As Exception
                ProcResult.Finalise(xmlParams, t1, Nothing, ex, Nothing, False)
            Finally
                'Finally clause executes even when exception thrown
                ProcResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If Connection IsNot Nothing Then
                    Connection.CloseConn()
                End If
                Connection.Dispose()
            End Try

            Return ProcResult
        Finally
            ' Hides the hourglass even if the inner cleanup throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
