' Runs the usp_ProcessAsset_MergeDuplicateAll stored procedure with no parameters and returns a
' ProcResult describing the outcome. Execute opens a connection and attaches Proc_InfoMessage,
' which collects server messages into _infoMessage. It then runs the procedure and finalises the
' result with any exception. In every case it copies the collected text into the result, detaches
' the handler, expires the process cache and closes the connection. The hourglass callbacks
' bracket the whole call.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports System.Collections.Concurrent

Namespace Silos.Asset_MergeDuplicateAll
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Asset_MergeDuplicateAll"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This returns True only when exactly one item has the id. Zero matches or
                ' duplicate matches both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' usp_ProcessAsset_MergeDuplicateAll
        ''' </summary>
        Public Function Execute() As ProcResult
            Dim params As New List(Of SqlParameter)
            Dim sessionGuid As String = Nothing

            LastActivityDateTime = DateTime.Now

            Try
                Dim r As New ProcResult With {
                    .ProcName = "usp_ProcessAsset_MergeDuplicateAll",
                    .RootName = "Asset_MergeDuplicateAll",
                    .Parameters = params,
                    .ProcType = ProcType.PROCESS
                }

                ' The callback is invoked only if a handler is assigned. The outer Finally hides
                ' the hourglass even when an exception escapes.
                ShowDALHourGlass?.Invoke()

                Using conn As New Connection
                    Dim com As New SqlCommand
                    Dim startTick = DateTime.Now.Ticks
                    ' A fresh builder is created for each call, so messages from an earlier run
                    ' are not carried into this result.
                    _infoMessage = New Text.StringBuilder
                    Try
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            com.Connection = conn.Conn
                            com.CommandType = CommandType.StoredProcedure
                            com.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAsset_MergeDuplicateAll)
                            com.CommandText = r.ProcName
                            com.Parameters.AddRange(params.ToArray)


                            ' The handler is attached before execution so that messages raised
                            ' while the procedure runs are captured.
                            AddHandler com.Connection.InfoMessage, AddressOf Proc_InfoMessage

                            com.ExecuteNonQuery()
                            If Not IsWeb Then DataLayer.DBWebCacheExpiry.Save(19357)
                            r.Finalise(sessionGuid, startTick, Nothing, Nothing, Nothing, False)
                        Else
                            ' This exception is caught by the general Catch below, so a connection
                            ' failure ends up in the ordinary exception slot of Finalise.
                            Throw New Exception(conn.ConnectionError)
                        End If
                    Catch ex As SqlException
                        ' SQL errors go into a different argument position from other exceptions.
                        r.Finalise(sessionGuid, startTick, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        r.Finalise(sessionGuid, startTick, Nothing, ex, Nothing, False)
                    Finally
                        ' If the connection never opened, this is the empty builder made for this call.
                        r.Information = _infoMessage

                        If com.Connection IsNot Nothing Then
                            ' Detaching the handler stops the connection from keeping a reference
                            ' back to this instance.
                            RemoveHandler com.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If

                        ' The process cache is expired whether the procedure succeeded or failed.
                        Call CacheExpiry.ExpireProcessRelatedCache()

                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                    End Try
                End Using

                Return r

            Finally
                HideDALHourGlass?.Invoke()
            End Try

        End Function


        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
