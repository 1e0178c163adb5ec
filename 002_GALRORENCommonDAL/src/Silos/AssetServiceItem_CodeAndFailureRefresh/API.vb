' Runs the refresh stored procedure with no parameters on a new connection and collects the
' server's info messages into the returned ProcResult. SQL and other errors inside the call are
' recorded through ProcResult.Finalise rather than thrown. Whatever the outcome, the cached lists
' of the code-and-failure export and list silos are then cleared. The hourglass callbacks and the
' shared last-activity time are updated around each call.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetServiceItem_CodeAndFailureRefresh
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute, filled by Proc_InfoMessage, and handed to the
        ''' result in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetServiceItem_CodeAndFailureRefresh"

        ''' <summary>
        ''' True only when exactly one cached item has the id; zero matches or duplicate ids give
        ''' False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' When OverrideQueryTimeout has a value it replaces the configured timeout for this
        ''' procedure.
        ''' </summary>
        Public Function Execute(Optional ByVal OverrideQueryTimeout? As Integer = Nothing) As ProcResult

            ' Parameters stays empty and keyParam stays Nothing, so the procedure is called with
            ' no arguments and each Finalise gets no key.
            Dim Parameters As New List(Of SqlParameter)
            Dim keyParam As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                Dim procResult As New ProcResult() _
                    With {.ProcName = "usp_ProcessAssetServiceItem_CodeAndFailureRefresh",
                          .RootName = "AssetServiceItem_CodeAndFailureRefresh",
                          .Parameters = Parameters,
                          .ProcType = Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim connection As New Connection
                Dim cmd As New SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                _infoMessage = New StringBuilder()
                Try
                    ' A failed open is turned into an exception carrying the connection's error
                    ' text, which the general Catch below records.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    cmd.Connection = connection.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetServiceItem_CodeAndFailureRefresh))
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    ' Attached before execution so PRINT and low-severity messages raised during
                    ' the procedure reach _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(keyParam, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    ' SqlException is caught before Exception and goes into its own Finalise
                    ' argument.
                    procResult.Finalise(keyParam, startTime, Nothing, Nothing, sqlex, False)

                Catch ex As Exception
                    procResult.Finalise(keyParam, startTime, Nothing, ex, Nothing, False)

                Finally
                    ' Messages are attached even after a failure, since the server may have sent
                    ' some before the error.
                    procResult.Information = _infoMessage

                    If cmd.Connection IsNot Nothing Then
                        ' Detached so the connection keeps no reference to this instance once the
                        ' call ends.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on success and on failure, so the related caches are emptied whenever
                    ' the procedure was attempted.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try

                Return procResult

            Finally
                ' The outer Finally hides the hourglass even if building the result or the cleanup
                ' throws.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class


    Public Class CacheExpiry
        ''' <summary>
        ''' Clears the cached items of both silos, so later requests to either must reload their
        ''' data.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.AssetServiceItem_CodeAndFailureExport.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem_CodeAndFailureList.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
