' Runs the stored procedure usp_ProcessDispatchOrder_Complete for one dispatch order and returns a
' ProcResult describing the outcome. Execute builds the two input parameters and opens a
' connection with the credentials supplied at construction, then executes the command. Server info
' messages are gathered into the result through Proc_InfoMessage. Errors are recorded on the
' result rather than thrown, and process-related cache is expired and the hourglass hidden whether
' or not the call succeeds.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Silos.[Interface]
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Namespace Silos.DispatchOrder_Complete
    Public Class API

#Region " Constructor Methods "

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

        ''' <summary>
        ''' ((Caching))
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DispatchOrder_Complete"

        ''' <summary>
        ''' ((Caching))
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so zero or duplicate matches
                ' both give False.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function Execute(Optional DispatchOrderID? As Integer = Nothing, Optional Undo As Boolean = False) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim userName As String = Nothing

            ' Set before any work, so activity is recorded even when the call later fails.
            APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim procResult As New ProcResult With {
                        .ProcName = "usp_ProcessDispatchOrder_Complete",
                        .RootName = "DispatchOrder_Complete",
                        .Parameters = parameters,
                        .ProcType = Constants.Enums.ProcType.PROCESS
                        }

                ' The null-conditional invoke does nothing when no hourglass handler is assigned.
                APSV.ShowDALHourGlass?.Invoke

                Dim dbConn As New Framework.Connection
                Dim sqlCmd As New SqlCommand
                ' Captured before the connection opens, so the timing passed to Finalise includes
                ' connecting.
                Dim startTime As Long = Date.Now.Ticks

                ' A fresh buffer per call keeps messages from an earlier call out of this result.
                _infoMessage = New Text.StringBuilder
                Try
                    ' A failed open becomes a plain Exception carrying the connection error, which
                    ' the general Catch below records.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    With sqlCmd
                        .Connection = dbConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrder_Complete)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(parameters.ToArray)

                        ' Attached before executing so messages raised during the procedure are
                        ' captured.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        .ExecuteNonQuery()

                        If Not APSV.IsWeb Then
                            APSV.DataLayer.DBWebCacheExpiry.Save(22584)
                        End If

                        procResult.Finalise(userName, startTime)
                    End With
                Catch e As SqlException
                    ' SqlException is caught first and passed in a different Finalise argument
                    ' than other exceptions; neither is rethrown.
                    procResult.Finalise(userName, startTime, , , e)
                Catch ex As Exception
                    procResult.Finalise(userName, startTime, , ex)
                Finally
                    procResult.Information = _infoMessage

                    ' Connection is still Nothing if opening failed before it was assigned, and
                    ' this check avoids removing a handler from a null connection.
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                End Try

                Return procResult
            Finally
                ' The outer Finally hides the hourglass even if building the parameters throws.
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
