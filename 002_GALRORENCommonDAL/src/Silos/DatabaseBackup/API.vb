' Runs the database backup stored procedure with an optional file name and returns a ProcResult
' that carries the server's informational messages. Execute opens a connection and subscribes a
' per-call handler to its InfoMessage event, so PRINT output collects in a StringBuilder. It then
' runs the procedure, and for non-web callers saves a web cache expiry entry. The Finally block
' stores the messages, unsubscribes the handler, expires related cache and releases the connection
' and command, whatever the outcome.
Imports System.Text
Imports Microsoft.Data

Namespace Silos.DatabaseBackup
Public Class API

#Region " Module Level "

	Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

#End Region 'Module Level

#Region " Constructors "

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

#End Region 'Constructors

#Region " Cache "

    ''' <summary>
    ''' Same cache members as the other silo APIs. Execute never reads or writes them.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DatabaseBackup"

    ''' <summary>
    ''' True only when exactly one cached item has the id.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region 'Cache

#Region " Process "

	Public Function Execute(Optional DatabaseBackupFileName As String = Nothing) As Framework.ProcResult

		' objects
		Dim params As New List(Of SqlClient.SqlParameter)

		' working variables
		Dim lastExecutedDALSQL As String = Nothing


		Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			' When no file name is given, Nothing is passed through as the parameter value.
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DatabaseBackupFileName", SqlDbType.VarChar, ParameterDirection.Input, DatabaseBackupFileName))

			Dim item As New Framework.ProcResult With {
				.ProcName = "usp_Admin_ProcessDatabaseBackup",
				.RootName = "DatabaseBackup",
				.Parameters = params,
				.ProcType = Constants.Enums.ProcType.PROCESS
			}

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Dim _dbConn As New Framework.Connection
			Dim _cmd As New SqlClient.SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks
			'PRINT messages from sql appended to this json, one builder per call
			Dim infoMessage As New StringBuilder
			Dim infoHandler As SqlClient.SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)
			Try
				'open
				If Not _dbConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(_dbConn.ConnectionError)

				'create sql command
				With _cmd
					.Connection = _dbConn.Conn
					.CommandType = CommandType.StoredProcedure
					.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessDatabaseBackup)
					.CommandText = item.ProcName

					'add input parameters
					.Parameters.AddRange(params.ToArray)

					' The handler is attached after the connection is set and before execution, so
					' every message raised while the procedure runs is captured.
					AddHandler .Connection.InfoMessage, infoHandler

					'execute 
					.ExecuteNonQuery()
				End With

                ' Only non-web callers save the expiry entry, using a fixed id.
                If Common.Helpers.APSV.IsWeb = False Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16046)

				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException
				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, ex, False)

			Catch ex As Exception
				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, ex, Nothing, False)

			Finally
				' Set in Finally, so messages printed before a failure still reach the caller.
				item.Information = infoMessage
				' Connection is still Nothing if opening failed before the command was set up, and
				' this check skips the removal in that case.
				If _cmd.Connection IsNot Nothing Then RemoveHandler _cmd.Connection.InfoMessage, infoHandler
				CacheExpiry.ExpireProcessRelatedCache()
				_dbConn?.CloseConn()
				_dbConn.Dispose()
				_cmd.Dispose()
			End Try

			Return item

		Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region 'Process

End Class
End Namespace
