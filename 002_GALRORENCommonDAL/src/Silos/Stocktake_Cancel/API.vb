' Runs the stocktake-cancel stored procedure and returns a ProcResult that carries its timing, any
' error and the server's info messages, instead of throwing. Execute builds the parameters, opens
' a new connection from the stored credentials and collects info messages through Proc_InfoMessage
' while the procedure runs. After every attempt, successful or not, it clears the related caches
' through CacheExpiry. It hides the hourglass only after the connection is closed.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Stocktake_Cancel
    Public Class API

#Region "Declarations"

        ''' <summary>
        ''' Set once in the constructor; every Execute call uses it to open its own new connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a new buffer on each Execute, filled by Proc_InfoMessage and attached to
        ''' the result in the Finally block.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Stocktake_Cancel"

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Cache Access"

        ''' <summary>
        ''' Returns True only when exactly one entry has the ID; no match or a duplicated ID both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region "Execute Function"

        ''' <summary>
        ''' A Nothing StocktakeID is passed to the procedure unchanged; Undo is sent as a bit.
        ''' </summary>
        Public Function Execute(Optional StocktakeID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

            Dim arrLst As New List(Of SqlParameter)
            Dim KeyData As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                arrLst.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                arrLst.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                ' Only a failure while building the parameters above, before pr exists, escapes to
                ' the caller; later failures are recorded in pr.
                Dim pr As New ProcResult With {
                    .ProcName = "usp_ProcessStocktake_Cancel",
                    .RootName = "Stocktake_Cancel",
                    .Parameters = arrLst,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTime As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try

                    ' A failed open is turned into an exception, so the general Catch below
                    ' records it in pr.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn

                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure, not fixed.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStocktake_Cancel)
                    cmd.CommandText = pr.ProcName
                    cmd.Parameters.AddRange(arrLst.ToArray())

                    ' Attached before execution so that messages raised while the procedure runs
                    ' are captured.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' Runs only outside web mode, and only when the procedure completes without
                    ' throwing.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20801)
                    pr.Finalise(KeyData, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' SQL errors go in the fifth Finalise argument and other errors in the fourth.
                    pr.Finalise(KeyData, startTime, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    pr.Finalise(KeyData, startTime, Nothing, ex, Nothing, False)
                Finally
                    pr.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Detached so the handler does not stay on the connection after this call.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Placed in Finally, so the caches are cleared even when the procedure fails.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return pr

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

#Region "Private Methods"

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
