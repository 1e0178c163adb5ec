' Runs a parameterless stored procedure that refreshes conveyor output data, then clears the
' conveyor output caches so that later reads reload from the database. API.Execute builds a
' ProcResult, opens a connection, runs the procedure, and collects any SQL info messages into the
' result. CacheExpiry clears the three related cache lists, and Execute calls it in its Finally
' block, so the caches are cleared whether the procedure succeeds or fails.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.ConveyorOutput_Refresh

Namespace Silos.ConveyorOutput_Refresh
	Public Class CacheExpiry

		''' <summary>
		''' Clears the CacheItemList of each of the three conveyor output data layer objects, so
		''' their next Get misses the cache and queries the database again.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
		End Sub

	End Class

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ConveyorOutput_Refresh"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID, so both a missing ID and a
				' duplicated ID give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		''' <summary>
		''' Created fresh on each Execute and filled by Proc_InfoMessage while the procedure runs.
		''' </summary>
		Private _infoMessage As Text.StringBuilder

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
			Dim parameters As New List(Of SqlClient.SqlParameter)
			Dim beginContext As String = Nothing

			' Records activity before any database work, so even a failing call counts as
			' activity.
			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				' Assigning to the function name makes the result visible to the Catch and Finally
				' blocks, which finalise it and attach the messages.
				Execute = New ProcResult() With {
					.ProcName = "usp_ProcessConveyorOutput_Refresh",
					.RootName = "ConveyorOutput_Refresh",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As New SqlClient.SqlCommand
				Dim beginDateTicks As Long = Now.Ticks
				_infoMessage = New Text.StringBuilder
				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					Else
						cmd.Connection = conn.Conn
						cmd.CommandType = CommandType.StoredProcedure
						' A caller-supplied timeout takes precedence; otherwise the timeout
						' configured for this procedure is used.
						cmd.CommandTimeout = If(OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConveyorOutput_Refresh))
						cmd.CommandText = Execute.ProcName
						cmd.Parameters.AddRange(parameters.ToArray())

						' The handler stays attached only for the duration of this call and is
						' removed in the Finally block.
						AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

						cmd.ExecuteNonQuery()

						Execute.Finalise(beginContext, beginDateTicks)
					End If

				Catch ex As SqlClient.SqlException
					Execute.Finalise(beginContext, beginDateTicks, Nothing, Nothing, ex)

				Catch ex As Exception
					Execute.Finalise(beginContext, beginDateTicks, Nothing, ex)

				Finally
					Execute.Information = _infoMessage
					' When OpenConn fails, cmd.Connection was never set, so the handler is only
					' removed if a connection was assigned.
					If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' Runs on success and on failure, because a failed refresh may still have
					' changed data.
					CacheExpiry.ExpireProcessRelatedCache()

					If Not conn Is Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
