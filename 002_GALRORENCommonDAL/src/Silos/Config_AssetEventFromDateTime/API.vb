' Runs the usp_System_ProcessConfig_AssetEventFromDateTime stored procedure with no parameters and
' returns its outcome as a ProcResult. Execute opens a fresh connection and hooks Proc_InfoMessage
' to gather server messages into _infoMessage. It then runs the procedure and passes any
' SqlException or other exception to Finalise rather than throwing it. The inner Finally attaches
' the messages, unhooks the handler, expires process-related cache and closes the connection. The
' outer Finally hides the hourglass that was shown at the start.
Option Explicit On
Option Strict On

Imports System.Text
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.Config_AssetEventFromDateTime
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Config_AssetEventFromDateTime"
    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both no match and duplicates give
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

	Public Function Execute() As GALROREN.Common.DAL.Framework.ProcResult
		Dim ret As GALROREN.Common.DAL.Framework.ProcResult
		Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
		Dim recordsAffected As String = Nothing
		APSV.LastActivityDateTime = DateTime.Now

        Try
			'result set for writer methods
			ret = New GALROREN.Common.DAL.Framework.ProcResult With {
				.ProcName = "usp_System_ProcessConfig_AssetEventFromDateTime",
				.RootName = "Config_AssetEventFromDateTime",
				.Parameters = params,
				.ProcType = DAL.Constants.Enums.ProcType.PROCESS
			}

            APSV.ShowDALHourGlass?.Invoke()

			Dim Connection As New DAL.Framework.Connection
			Dim cmd As New SqlCommand()
			Dim msStart As Long = DateTime.Now.Ticks
			' Created fresh on each run before the handler is hooked, so Information carries only
			' this run's server messages.
			_infoMessage = New StringBuilder
			Try
				If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
				cmd.Connection = Connection.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_System_ProcessConfig_AssetEventFromDateTime)
				cmd.CommandText = ret.ProcName
				cmd.Parameters.AddRange(params.ToArray())

				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()
				' recordsAffected stays Nothing because the count from ExecuteNonQuery is not
				' kept. The exception slot that is filled tells Finalise which kind of failure
				' occurred.
				ret.Finalise(recordsAffected, msStart, Nothing, Nothing, Nothing, False)
			Catch sqlEx As SqlException
				ret.Finalise(recordsAffected, msStart, Nothing, Nothing, sqlEx, False)
			Catch generalEx As Exception
				ret.Finalise(recordsAffected, msStart, Nothing, generalEx, Nothing, False)
			Finally
				ret.Information = _infoMessage

				If (cmd.Connection IsNot Nothing) Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				' Runs whether or not the procedure failed, so related cached data is expired
				' after every attempt.
				CacheExpiry.ExpireProcessRelatedCache()

				If Connection IsNot Nothing Then Connection.CloseConn()
				Connection.Dispose()
			End Try
		Finally
            APSV.HideDALHourGlass?.Invoke()
		End Try

		Return ret
	End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
