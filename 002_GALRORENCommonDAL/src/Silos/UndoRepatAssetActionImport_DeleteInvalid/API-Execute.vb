Imports Microsoft.Data
Imports Microsoft.Data.SqlClient

Namespace Silos.UndoRepatAssetActionImport_DeleteInvalid
	Partial Public Class API

		''' <summary>
		''' Replaced at each Execute. Proc_InfoMessage appends to whichever builder is current.
		''' </summary>
		Private _infoMessage As System.Text.StringBuilder

#Region " Standard Execute Methods "

		''' <summary>
		''' The standard Execute procedure to call a stored procedure and handle errors.
		''' </summary>
		Public Function Execute(Optional OwnerClientID As Integer? = Nothing) As Framework.ProcResult

			Dim params As New List(Of SqlClient.SqlParameter)
			Dim errorMessage As String = Nothing

			Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
			Try
				' A Nothing OwnerClientID is still passed to CreateParameter.
				params.Add(Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))

				' Built before connecting, so every failure path still returns a result naming the
				' proc and its parameters.
				Dim result As New Framework.ProcResult With {.ProcName = "usp_ProcessUndoRepatAssetActionImport_DeleteInvalid", .RootName = "UndoRepatAssetActionImport_DeleteInvalid", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}

				Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				'determine connection
				Dim conn As New Framework.Connection
				Dim command As New SqlClient.SqlCommand
				Dim queryStartTicks As Long = Date.Now.Ticks

				_infoMessage = New System.Text.StringBuilder
				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					With command
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessUndoRepatAssetActionImport_DeleteInvalid)
						.CommandText = result.ProcName
						.Parameters.AddRange(params.ToArray)
					End With
					'set for capture sql Information messages
					' Attached only for this call, so messages the proc prints end up in
					' result.Information.
					AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
					command.ExecuteNonQuery()
					result.Finalise(errorMessage, queryStartTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					result.Finalise(errorMessage, queryStartTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(errorMessage, queryStartTicks, Nothing, ex, Nothing, False)
				Finally
					'set information
					result.Information = _infoMessage
					'tidy up the event handler to stop cross-referencing calls to DataAdapter
					If command.Connection IsNot Nothing Then
						' Detached so the connection no longer calls back into this instance.
						RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					' This runs in Finally, so the dependent caches are cleared even when the
					' delete failed.
					CacheExpiry.ExpireProcessRelatedCache()         'any proc caches to expire go here
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return result

			Finally
				Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Store the SQL Information messages that are sent in the _infoMessage property.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			' Each message goes on its own line.
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region

	End Class
End Namespace
