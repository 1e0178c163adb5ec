' Runs a parameterless refresh procedure for report files and returns a ProcResult that also
' carries the informational messages the server sent during execution. Execute replaces
' _infoMessage and attaches Proc_InfoMessage to the connection's InfoMessage event before running
' the command. In its Finally it hands the collected text to result.Information and detaches the
' handler. Report file caches are cleared afterwards whether or not the procedure succeeded.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_Refresh

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared between Execute and the event handler; it is replaced at the start of each
		''' Execute, so it holds only the latest call's messages.
		''' </summary>
		Private _infoMessage As Text.StringBuilder
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ReportFile_Refresh"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region " Execute "
		Public Function Execute() As ProcResult
			Dim sqlParams As New List(Of SqlParameter)
			Dim result As ProcResult
			Dim exceptionEx As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try
				result = New ProcResult With {
					.ProcName = "usp_ProcessReportFile_Refresh",
					.RootName = "ReportFile_Refresh",
					.Parameters = sqlParams,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				APSV.ShowDALHourGlass?.Invoke()
				Using conn As New Connection
					Dim comm As New SqlCommand
					Dim commStartTicks As Long = DateTime.Now.Ticks

					_infoMessage = New Text.StringBuilder
					Try

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If
						comm.Connection = conn.Conn
						comm.CommandType = CommandType.StoredProcedure
						comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessReportFile_Refresh)
						comm.CommandText = result.ProcName
						comm.Parameters.AddRange(sqlParams.ToArray)

						' Attached before the command runs so messages raised while the procedure
						' executes are captured.
						AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
						comm.ExecuteNonQuery()
						If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18402)

						result.Finalise(exceptionEx, commStartTicks)

					Catch sqlEx As SqlException
						result.Finalise(exceptionEx, commStartTicks, , , sqlEx)
					Catch ex As Exception
						result.Finalise(exceptionEx, commStartTicks, , ex)
					Finally
						result.Information = _infoMessage
						' The guard covers the case where OpenConn failed before comm.Connection
						' was assigned, which leaves it Nothing.
						If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

						CacheExpiry.ExpireProcessRelatedCache()
						conn.CloseConn()
					End Try
				End Using

				Return result
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Appends each message on its own line.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region


	End Class

End Namespace
