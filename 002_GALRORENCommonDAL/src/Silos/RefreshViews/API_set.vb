' Runs the usp_Admin_ProcessRefreshViews stored procedure, with no parameters, each time Execute
' is called, and returns a ProcResult describing the outcome rather than throwing. Execute stamps
' the activity time, shows the DAL hourglass, opens a connection from the credentials given to the
' constructor, and gathers SQL info messages through Proc_InfoMessage into _infoMessage. Its
' Finally steps attach those messages, remove the handler, call the cache expiry and close the
' connection, and only then is the hourglass hidden.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports GALROREN.Common.Helpers

Namespace Silos.RefreshViews
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "RefreshViews"

#Region "Properties"
        ''' <summary>
        ''' Exactly one matching item gives True; no match or duplicate ids give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

        ''' <summary>
        ''' Has no timeout override; the timeout always comes from GetQueryTimeout for this
        ''' procedure.
        ''' </summary>
        Public Function Execute() As ProcResult
            Dim ResultDataSet As New ProcResult
            Dim parameters As New List(Of SqlParameter)
            ' Stays Nothing; it is only passed on to Finalise.
            Dim _CacheItemID As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try
                With ResultDataSet
                    .ProcName = "usp_Admin_ProcessRefreshViews"
                    .RootName = "RefreshViews"
                    .Parameters = parameters
                    .ProcType = Enums.ProcType.PROCESS
                End With


                APSV.ShowDALHourGlass?.Invoke()


                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startAddTicks As Long = DateTime.Now.Ticks

                ' Recreated on every call, so messages from an earlier run do not carry over into
                ' this result.
                _infoMessage = New StringBuilder
                Try
                    Dim connOK As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)

                    If Not connOK Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Admin_ProcessRefreshViews)
                    cmd.CommandText = ResultDataSet.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ResultDataSet.Finalise(_CacheItemID, startAddTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    ' SQL errors go to Finalise's fifth argument and other failures to its fourth;
                    ' both are caught here and reported only through the ProcResult.
                    ResultDataSet.Finalise(_CacheItemID, startAddTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception
                    ResultDataSet.Finalise(_CacheItemID, startAddTicks, Nothing, ex, Nothing, False)

                Finally
                    ResultDataSet.Information = _infoMessage
                    ' Runs only if the connection was assigned, which happens after a successful
                    ' open.
                    If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Moved here to overcome potential SQLException
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Closed and disposed after the cache expiry call, so the connection is
                    ' released even when the procedure failed.
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return ResultDataSet
        End Function

        ''' <summary>
        ''' Each InfoMessage event adds one line; the text ends up in ResultDataSet.Information.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry
        ''' <summary>
        ''' Called from Execute's Finally after every run; its body is empty, so the call has no
        ''' effect.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

        End Sub
    End Class

End Namespace
