' Runs the usp_ProcessClientInvoiceLine_Refresh stored procedure with no parameters and returns a
' ProcResult describing the outcome rather than throwing. Execute opens a connection from the
' credentials given to the constructor, routes server info messages into a per-call buffer through
' Proc_InfoMessage, and records success or the caught exception through Finalise. Once the call
' has finished, whether it succeeded or failed, it clears the related silo caches through
' CacheExpiry and closes the connection. The DAL hourglass callbacks bracket the whole call.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.ClientInvoiceLine_Refresh
	Public Class API

#Region " Variables "

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Replaced at the start of each Execute and filled by Proc_InfoMessage while the procedure
		''' runs, then handed to ProcResult.Information.
		''' </summary>
		Private _infoMessage As System.Text.StringBuilder

#End Region

#Region " Properties "

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ClientInvoiceLine_Refresh"

		''' <summary>
		''' True only when exactly one cached item has this id, so zero or duplicate matches both
		''' give False.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Int64) As Boolean
			Get
				Dim cacheItem = CacheItemList.Where(Function(item) item.CacheItemID = id)
				Return cacheItem.Count = 1
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region " Methods "

		Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
			Dim LinqParameters = New List(Of SqlClient.SqlParameter)


			Dim ErrorMessage As String = Nothing

			GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
			Try

				Dim ProcResult = New ProcResult() With {
					.ProcName = "usp_ProcessClientInvoiceLine_Refresh",
					.RootName = "ClientInvoiceLine_Refresh", ' [CacheName or ProcName]
					.Parameters = LinqParameters,
					.ProcType = Enums.ProcType.PROCESS
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn = New Connection
				Dim cmd As New SqlClient.SqlCommand
				Dim StartTime As Int64 = DateTime.Now.Ticks

				_infoMessage = New System.Text.StringBuilder

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' Uses the caller's override when it has a value, otherwise the timeout
					' configured for this procedure.
					cmd.CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientInvoiceLine_Refresh))
					cmd.CommandText = ProcResult.ProcName
					cmd.Parameters.AddRange(LinqParameters.ToArray)

					' Attached before executing so that messages raised during the call are
					' collected; the Finally block detaches it.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()

					If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21669)

					ProcResult.Finalise(ErrorMessage, StartTime, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					' SQL errors and other errors go to different Finalise arguments, and neither
					' is rethrown, so callers must check the returned ProcResult.
					ProcResult.Finalise(ErrorMessage, StartTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					ProcResult.Finalise(ErrorMessage, StartTime, Nothing, ex, Nothing, False)
				Finally
					ProcResult.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' Runs inside Finally, so dependent caches are emptied even when the procedure
					' failed.
					CacheExpiry.ExpireProcessRelatedCache()

					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return ProcResult
			Finally
				' The outer Finally hides the hourglass even if building the command or connection
				' throws before the inner Try.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region

#Region " Classes "

#End Region

	End Class
End Namespace
