' Runs the dispatch-order import delete procedure for one DispatchOrderID and returns the outcome
' as a ProcResult, without throwing database errors. Execute opens a connection from the stored
' credentials and sends the connection's InfoMessage events to _infoMessage through
' Proc_InfoMessage. Its Finally blocks always attach the collected messages, clear related caches
' through CacheExpiry, close the connection and hide the hourglass.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderImport_Delete

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by Execute and Proc_InfoMessage, and replaced at the start of each call, so it
        ''' holds only the latest run's messages.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DispatchOrderImport_Delete"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only for exactly one match; two items with ID 5 give Count 2 and so False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Only errors inside the inner Try go into the result; a failure while building the
        ''' parameter still reaches the caller, after the hourglass is hidden.
        ''' </summary>
        Public Function Execute(Optional ByVal DispatchOrderID As Integer? = Nothing) As ProcResult
            Dim retVal As ProcResult
            Dim _Parameters As New List(Of SqlParameter)
            ' Never assigned, so every Finalise call gets Nothing as its key.
            Dim cacheKey As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                _Parameters.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

                retVal = New ProcResult With {
                    .ProcName = "usp_ProcessDispatchOrderImport_Delete",
                    .RootName = "DispatchOrderImport_Delete",
                    .Parameters = _Parameters,
                    .ProcType = ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim dbConnection As New Connection
                Dim sqlCmd As New SqlCommand
                Dim epoch As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    ' OpenConn reports failure by returning False, so this throws to reach the
                    ' general Catch with the connection's error text.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                    _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If
                    sqlCmd.Connection = dbConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrderImport_Delete)
                    sqlCmd.CommandText = retVal.ProcName
                    sqlCmd.Parameters.AddRange(_Parameters.ToArray())

                    ' Subscribed before execution so messages raised while the procedure runs are
                    ' captured.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()

                    retVal.Finalise(cacheKey, epoch, Nothing, Nothing, Nothing, False)
                Catch sex As SqlException
                    ' SqlException derives from Exception, so it must be caught first to reach its
                    ' own Finalise slot.
                    retVal.Finalise(cacheKey, epoch, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    retVal.Finalise(cacheKey, epoch, Nothing, ex, Nothing, False)
                Finally
                    ' Set on success and on failure, keeping messages logged before an error.
                    retVal.Information = _infoMessage
                    ' Connection is still Nothing if opening failed, leaving no handler to remove.
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    CacheExpiry.ExpireProcessRelatedCache()

                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return retVal
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
