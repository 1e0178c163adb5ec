' Runs the stored procedure usp_ProcessStockLocation_CloseStockCage with a location ID, a stock
' cage location name and an undo flag, and returns a ProcResult describing the outcome. Execute
' builds the parameters, opens a connection with the credentials given at construction, and
' collects server info messages through Proc_InfoMessage while the command runs. It then expires
' process-related cache and closes the connection whether the call succeeded or not. Errors raised
' inside the connection block are recorded in the result rather than thrown.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_CloseStockCage
Public Class API

#Region "    Private Fields  "

	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared by Execute and Proc_InfoMessage; recreated per call so messages from an earlier run
	''' never carry over into the next result.
	''' </summary>
	Private _infoMessage As System.Text.StringBuilder

#End Region

#Region "    Properties  "

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_CloseStockCage"

	Public ReadOnly Property CacheExists(id As Int64) As Boolean
		Get
			' True only when exactly one item has this ID; none or duplicates both give False.
			Return CacheItemList.Where(Function(item) (item.CacheItemID = id)).Count = 1
		End Get
	End Property

#End Region

#Region "Constructors"

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "    Execute   "

#If DEBUG Then
#Else
	<System.Diagnostics.DebuggerNonUserCodeAttribute()>
#End If
	Public Function Execute(Optional LocationID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional Undo As Boolean = False) As Framework.ProcResult
		Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
		Dim fullErrorText As String = Nothing
		Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try
			params.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			params.Add(Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
			params.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

			Dim procResult As New Framework.ProcResult With {.ProcName = "usp_ProcessStockLocation_CloseStockCage",
																						.RootName = "StockLocation_CloseStockCage",
																						.Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}

			' Shown only if a handler is set; the outer Finally hides it on every exit path.
			Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Using conn As New Framework.Connection
				Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				_infoMessage = New System.Text.StringBuilder
				Try
					' A failed open turns the connection's error text into an exception, which the
					' Catch below records in procResult.
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
														_appDbCredentials.UserName, _appDbCredentials.Password) Then
						'good!
					Else
						Throw New Exception(conn.ConnectionError)
					End If

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_CloseStockCage)
					cmd.CommandText = procResult.ProcName

					cmd.Parameters.AddRange(params.ToArray)

					' Attached before execution so server messages are captured into _infoMessage;
					' detached in Finally.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()
					If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20483)

					procResult.Finalise(fullErrorText, startTicks)

				Catch ex As Microsoft.Data.SqlClient.SqlException
					' SqlExceptions go in a different argument slot than other exceptions, so
					' Finalise can tell them apart.
					procResult.Finalise(fullErrorText, startTicks, Nothing, Nothing, ex)

				Catch ex As Exception
					procResult.Finalise(fullErrorText, startTicks, Nothing, ex)

				Finally
					procResult.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Runs after both success and failure, so cache is expired even when the
					' procedure errors.
					CacheExpiry.ExpireProcessRelatedCache()

					conn?.CloseConn()
				End Try

			End Using

			Return procResult

		Finally
			Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
		' Each server message becomes its own line in the result's Information.
		_infoMessage.AppendLine(e.Message)
	End Sub

#End Region

End Class
End Namespace
