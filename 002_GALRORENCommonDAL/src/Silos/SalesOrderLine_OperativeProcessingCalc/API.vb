' Runs a parameterless processing stored procedure and collects server info messages into a buffer
' that is returned on the result. Execute opens a connection, attaches the message handler,
' executes and records the outcome through Finalise. Its Finally block then copies the messages,
' detaches the handler, clears related caches in other silos and closes the connection. Because
' the buffer is instance state, overlapping calls on one instance write into the same buffer.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_OperativeProcessingCalc

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' This buffer belongs to the instance, not the call. Each Execute replaces it before the
		''' connection opens.
		''' </summary>
		Private _infoMessage As Text.StringBuilder

		Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_OperativeProcessingCalc"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

			' Stays empty; the same list is stored on the result and passed to the command.
			Dim params As New List(Of SqlClient.SqlParameter)
			Dim connectionString As String = Nothing
			Dim result As ProcResult

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				result = New ProcResult With {
					.ProcName = "usp_ProcessSalesOrderLine_OperativeProcessingCalc",
					.RootName = "SalesOrderLine_OperativeProcessingCalc",
					.Parameters = params,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection
				Dim sqlCommand As New SqlClient.SqlCommand

				Dim ProcStartTimeTicks As Long = Date.Now.Ticks

				_infoMessage = New Text.StringBuilder
				Try

					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

						sqlCommand.Connection = conn.Conn
						sqlCommand.CommandType = CommandType.StoredProcedure
						' An override wins; for example, 600 gives 600 seconds, and Nothing falls
						' back to the configured timeout.
						sqlCommand.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_OperativeProcessingCalc))
						sqlCommand.CommandText = result.ProcName
						sqlCommand.Parameters.AddRange(params.ToArray)

						' Messages the server sends during execution are appended by
						' Proc_InfoMessage.
						AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

						sqlCommand.ExecuteNonQuery()

						result.Finalise(connectionString, ProcStartTimeTicks)

					Else

						Throw New Exception(conn.ConnectionError)

					End If

				Catch excSQL As SqlClient.SqlException

					result.Finalise(connectionString, ProcStartTimeTicks, sqlException:=excSQL)


				Catch exc As Exception

					result.Finalise(connectionString, ProcStartTimeTicks, exception:=exc)

				Finally

					' Messages are attached whether the run succeeded or failed.
					result.Information = _infoMessage

					' If the connection never opened, Connection is Nothing and there is no
					' handler to remove.
					If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' Dependent caches are cleared after every attempt, including failed ones.
					CacheExpiry.ExpireProcessRelatedCache()

					conn.CloseConn()

					conn.Dispose()

				End Try

				Return result

			Finally

				Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' Each server message goes on its own line of the current buffer.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

			_infoMessage.AppendLine(e.Message)

		End Sub

	End Class

End Namespace
