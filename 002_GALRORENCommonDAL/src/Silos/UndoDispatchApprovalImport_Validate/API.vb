' Calls the validate stored procedure for one optional dispatch order ID and returns its outcome
' as a ProcResult, with no rows read. Execute gathers the procedure's informational messages
' through a connection event handler into an instance StringBuilder, and copies them onto the
' result afterwards. All outcomes are recorded in the result and not thrown. Cleanup runs in a
' fixed order: attach messages, detach the handler, call this namespace's CacheExpiry hook (whose
' body is empty), then close the connection.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.UndoDispatchApprovalImport_Validate

    ''' <summary>
    '''Carries out "usp_ProcessUndoDispatchApprovalImport_Validate"
    ''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		' SqlMessage returned by the stored proc
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of CacheItem)
		Friend Property CacheName As String

		''' <summary>
		''' Counts items whose CacheItemID equals id and answers True only for a count of exactly
		''' one, so an ID stored twice reads as absent.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)

			CacheItemList = New BlockingCollection(Of CacheItem)
			CacheName = "UndoDispatchApprovalImport_Validate"

			_appDbCredentials = appDbCredentials
		End Sub

        Public Function Execute( _
         Optional ByVal DispatchOrderID As Integer? = Nothing _
        ) As ProcResult

            Dim _parameterList As New List(Of SqlParameter)
            Dim _extraInfo As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try
                _parameterList.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

                Dim retVal As New ProcResult With {.ProcName = "usp_ProcessUndoDispatchApprovalImport_Validate", .RootName = "UndoDispatchApprovalImport_Validate", .Parameters = _parameterList, .ProcType = ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As New SqlCommand
                ' The start tick is taken before the connection opens, so whatever Finalise
                ' derives from it includes the connection time.
                Dim procBeginTicks As Long = DateTime.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    ' OpenConn reports failure through its return value, so it is turned into an
                    ' exception here to reach the general Catch and be recorded in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessUndoDispatchApprovalImport_Validate)

                    cmd.CommandText = retVal.ProcName
                    cmd.Parameters.AddRange(_parameterList.ToArray())

                    ' The handler is attached only after the open succeeds, because cmd.Connection
                    ' is assigned only then.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException is caught first because it is also an Exception; swapping the
                    ' two Catch blocks would send database errors to the general slot.
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, ex, Nothing, False)
                Finally
                    retVal.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' This detaches the handler so that later messages on this connection no
                        ' longer write into _infoMessage.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return retVal

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
