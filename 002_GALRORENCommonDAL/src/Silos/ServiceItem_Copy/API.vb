' Runs the stored procedure that copies service items for a service contract and reports the
' outcome as a ProcResult. Execute builds the two parameters and opens a connection with the
' stored credentials. It runs the procedure, reads the output contract ID back, and gathers any
' server info messages through Proc_InfoMessage into a builder made for that call. Whatever
' happens, the Finally block attaches those messages to the result, detaches the handler, clears
' the related list caches through CacheExpiry and closes the connection. The outer Finally hides
' the busy indicator.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports GALROREN.Common.Framework.Repository

Namespace Silos.ServiceItem_Copy

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage while the procedure
		''' runs.
		''' </summary>
		Private _infoMessage As StringBuilder
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ServiceItem_Copy"

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one cached entry carries this ID; no match and duplicate
				' matches both give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(
		Optional ByVal ServiceContractID As Integer? = Nothing,
		Optional ByVal FromServiceContractID As Integer? = Nothing
) As ProcResult
			Dim SQLParameters As New List(Of SqlParameter)
			Dim errorText As String = Nothing

			APSV.LastActivityDateTime = Date.Now
			' ServiceContractID is InputOutput so the procedure can hand back a contract ID, which
			' is read after execution into ReturnValue, with a database null becoming Nothing.
			Try

				' ----------------------------------------------------------------------------------------------------------------------------------------

				SQLParameters.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractID))
				SQLParameters.Add(ParameterHelper.CreateParameter("FromServiceContractID", SqlDbType.Int, ParameterDirection.Input, FromServiceContractID))

				' ----------------------------------------------------------------------------------------------------------------------------------------

				Dim pr As ProcResult = New ProcResult With {.ProcName = "usp_ProcessServiceItem_Copy", _
				                         .RootName = "ServiceItem_Copy", _
				                         .Parameters = SQLParameters, _
				                         .ProcType = Constants.Enums.ProcType.PROCESS}

				' The outer Finally hides this indicator, so it is cleared even when connecting
				' fails.
				APSV.ShowDALHourGlass?.Invoke()
				Dim conn As New Connection
				Dim cmd As New SqlCommand
				' Start tick count handed to whichever Finalise call ends the run.
				Dim mark As Long = Date.Now.Ticks

				_infoMessage = New StringBuilder
				Try

					' A failed open raises the connection's own error text, which the general
					' Exception handler passes to Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessServiceItem_Copy)
					cmd.CommandText = pr.ProcName
					cmd.Parameters.AddRange(SQLParameters.ToArray)

					'enable connection to trap the info messages.
					' The builder is reset before the connection opens, so Information holds only this
					' call's server messages.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					'execute the proc
					cmd.ExecuteNonQuery()

					'return linked parameter values
					pr.ReturnValue = If(cmd.Parameters("@ServiceContractID").Value Is DBNull.Value, Nothing, DirectCast(cmd.Parameters("@ServiceContractID").Value, Integer?))

					' ----------------------------------------------------------------------------------------------------------------------------------------

					If Not APSV.IsWeb Then
						' Only non-web processes record the change through DBWebCacheExpiry.Save,
						' with a fixed value.
						APSV.DataLayer.DBWebCacheExpiry.Save(16278)
					End If

					pr.Finalise(errorText, mark, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					' SQL errors and other errors are passed in separate argument slots of
					' Finalise.
					pr.Finalise(errorText, mark, Nothing, Nothing, ex, False)
				Catch ex As Exception
					pr.Finalise(errorText, mark, Nothing, ex, Nothing, False)
				Finally
					' Runs on success and failure alike, so the result always carries whatever
					' server messages arrived before the call ended.
					pr.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					'called from here because its easier to manage cache expiry for process related crap in 1 place.
					CacheExpiry.ExpireProcessRelatedCache

					' The dependent caches have just been cleared on every path, failures
					' included; only then is the connection closed and disposed.
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return pr

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Attached only for the duration of Execute; each server message is appended on its own
		''' line.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
