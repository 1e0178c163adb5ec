' Runs one stored procedure that sets a single bit flag, and wraps the call with a busy indicator,
' timing, capture of server info messages and cache expiry. Execute builds the parameter list and
' a ProcResult that describes the call, opens a connection from the credentials given to the
' constructor, runs the command and records the outcome through Finalise. Proc_InfoMessage appends
' to a builder that Execute recreates on each call, so the result carries only that call's
' messages. A keyed lookup over the cache item collection reports whether an id is cached.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Config_IsWebsiteActionNotification
Public Class API

#Region " Variables "
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_IsWebsiteActionNotification"
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True only when exactly one cached item carries the id, so zero or duplicate matches
            ' both give False; each lookup scans the whole collection.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Errors from the connection onward are caught and stored on the result through Finalise; the
    ''' outer Try only makes sure the hourglass is hidden.
    ''' </summary>
    Public Function Execute(Optional IsWebsiteActionNotification As Boolean = False) As ProcResult
        Dim args As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim returnID As String = Nothing
        Dim result As ProcResult
        ' Stamped before any work, so it updates even when the call fails.
        APSV.LastActivityDateTime = DateTime.Now

        Try
            args.Add(ParameterHelper.CreateParameter("IsWebsiteActionNotification", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsWebsiteActionNotification))
            result = New ProcResult
            result.ProcName = "usp_ProcessConfig_IsWebsiteActionNotification"
            result.RootName = "Config_IsWebsiteActionNotification"
            result.Parameters = args
            result.ProcType = Constants.Enums.ProcType.PROCESS

            'hourglass
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand = New Microsoft.Data.SqlClient.SqlCommand
            ' Ticks are taken before the connection opens, so the elapsed time given to Finalise
            ' includes connecting.
            Dim start As Int64 = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                'Open connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Raising here sends a failed open to the general catch, so it is recorded on
                    ' the result and not thrown to the caller.
                    Throw (New Exception(conn.ConnectionError))
                End If

                'Define the command
                cmd.Connection = conn.Conn
                cmd.CommandType = System.Data.CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_IsWebsiteActionNotification)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(args.ToArray)

                'Attach an InfoMessageEvent Listener to the connection
                ' The handler is attached before the command runs so that server messages raised
                ' during the call land in the fresh builder.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                'Execute the command
                cmd.ExecuteNonQuery()

                If Not APSV.IsWeb Then
                    ' Runs only outside web mode, and only after the procedure returns without
                    ' error.
                    APSV.DataLayer.DBWebCacheExpiry.Save(19789)
                End If

                'Get the return values
                result.Finalise(returnID, start, Nothing, Nothing, Nothing, False)
            Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                ' SQL exceptions fill a different Finalise argument than other exceptions, so the
                ' result can tell them apart.
                result.Finalise(returnID, start, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(returnID, start, Nothing, ex, Nothing, False)
            Finally
                'Add the information messages
                result.Information = _infoMessage

                'Remove InfoMessageEvent Listener to the connection
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs whether the call succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            ' Also runs when setup before the inner Try throws, so the hourglass is never left
            ' showing.
            APSV.HideDALHourGlass?.Invoke()
        End Try 'hourglass
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class
End Namespace
