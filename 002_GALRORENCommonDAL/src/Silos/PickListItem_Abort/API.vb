' Runs the pick list item abort stored procedure, or its undo when Undo is True, against the
' database named by the credentials given at construction. Execute builds the two input
' parameters, opens a connection and executes the procedure with no result set. Server info
' messages are gathered through Proc_InfoMessage into a buffer that is reset on each call.
' Whatever the outcome, it then clears the pick list and pick list item caches through CacheExpiry
' and closes the connection. The hourglass callback shown at the start is hidden on the way out.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports System.Text

Namespace Silos.PickListItem_Abort
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As StringBuilder
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
		Friend Property CacheName As String = "PickListItem_Abort"
		''' <summary>
		''' True only when exactly one cached item carries the given CacheItemID; zero matches or
		''' several matches give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function Execute(Optional ByVal PickListItemID As Integer? = Nothing, Optional ByVal Undo As Boolean = False) As ProcResult
			Dim lProcResult As GALROREN.Common.DAL.Framework.ProcResult
			Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim lMsg As String = Nothing
			GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
			Try
				lParameters.Add(Helpers.ParameterHelper.CreateParameter("PickListItemID", Data.SqlDbType.Int, Data.ParameterDirection.Input, PickListItemID))
				lParameters.Add(Helpers.ParameterHelper.CreateParameter("Undo", Data.SqlDbType.Bit, Data.ParameterDirection.Input, Undo))
				lProcResult = New GALROREN.Common.DAL.Framework.ProcResult() With {
				  .ProcName = "usp_ProcessPickListItem_Abort",
				  .RootName = "PickListItem_Abort",
				  .Parameters = lParameters,
				  .ProcType = ProcType.PROCESS
				}
				GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
				Dim lDBConn As New Framework.Connection()
				Dim lDBCmd As New Microsoft.Data.SqlClient.SqlCommand
				Dim lStart As Long = Date.Now.Ticks
				_infoMessage = New StringBuilder
				Try
					' A failed open is turned into an exception so that the general Catch records
					' it in the result through Finalise, rather than letting it escape.
					If Not lDBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(lDBConn.ConnectionError)
					End If
					lDBCmd.Connection = lDBConn.Conn
					lDBCmd.CommandType = CommandType.StoredProcedure
					lDBCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPickListItem_Abort)
					lDBCmd.CommandText = lProcResult.ProcName
					lDBCmd.Parameters.AddRange(lParameters.ToArray)
					'
					' Collects server info messages raised during this execution, such as PRINT
					' output, into the buffer reset for this call.
					AddHandler lDBCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					'
					lDBCmd.ExecuteNonQuery()
					'
					lProcResult.Finalise(lMsg, lStart)
				Catch oException As Microsoft.Data.SqlClient.SqlException
					lProcResult.Finalise(lMsg, lStart, sqlException:=oException)
				Catch bException As Exception
					lProcResult.Finalise(lMsg, lStart, exception:=bException)
				Finally
					' The info buffer is attached to the result even on failure, so server
					' messages printed before an error are still returned.
					lProcResult.Information = _infoMessage
					' Connection is only assigned after a successful open, so this check skips
					' RemoveHandler when opening failed.
					If lDBCmd.Connection IsNot Nothing Then RemoveHandler lDBCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					'
					CacheExpiry.ExpireProcessRelatedCache()
					'
					If lDBConn IsNot Nothing Then lDBConn.CloseConn()
					lDBConn.Dispose()
				End Try
				Return lProcResult
			Finally
				GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
		Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
	End Class
End Namespace
