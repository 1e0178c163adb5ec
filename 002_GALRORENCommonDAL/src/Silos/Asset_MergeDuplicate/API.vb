' Runs the stored procedure usp_ProcessAsset_MergeDuplicate with an asset ID and a new asset ID,
' and returns the outcome as a ProcResult. Execute opens a connection from the stored credentials
' and hooks Proc_InfoMessage so server messages collect in a shared StringBuilder. It then runs
' the procedure and reads AssetID back as the return value. Failures are recorded through Finalise
' instead of being rethrown, and cleanup always runs afterwards.
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.Asset_MergeDuplicate

	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
		Private _infoMessage As Text.StringBuilder
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "Asset_MergeDuplicate"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Only exactly one match gives True, so a duplicated ID reads as False, the same
				' as no match.
				Return (From item As Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Function Execute(Optional AssetID As Integer? = Nothing, Optional NewAssetID As Integer? = Nothing) As DAL.Framework.ProcResult

			Dim parameters As New List(Of SqlClient.SqlParameter)
			Dim deadlockErrorMessage As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				' InputOutput lets the procedure write a value back into AssetID, which becomes
				' the result.
				parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.InputOutput, AssetID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("NewAssetID", SqlDbType.Int, ParameterDirection.Input, NewAssetID))

				Dim procResult As New Framework.ProcResult With {
					.ProcName = "usp_ProcessAsset_MergeDuplicate",
					.RootName = "Asset_MergeDuplicate",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

#If Not NET8_0_OR_GREATER Then
				APSV.ShowDALHourGlass?.Invoke()
#End If

				Dim conn As New Framework.Connection
				Dim comm As New SqlClient.SqlCommand
				Dim startTickCount As Long = DateTime.Now.Ticks
				' The builder is a field, so each call replaces the one from the previous call.
				_infoMessage = New Text.StringBuilder
				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					comm.Connection = conn.Conn
					comm.CommandType = CommandType.StoredProcedure
					comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAsset_MergeDuplicate)
					comm.CommandText = procResult.ProcName
					comm.Parameters.AddRange(parameters.ToArray)

					AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

					comm.ExecuteNonQuery()

					' DBNull becomes Nothing here because casting DBNull to Integer? would fail.
					If comm.Parameters("@AssetID").Value Is DBNull.Value Then
						procResult.ReturnValue = Nothing
					Else
						procResult.ReturnValue = CType(comm.Parameters("@AssetID").Value, Integer?)
					End If

#If NET8_0_OR_GREATER = False Then
					If APSV.IsWeb = False Then
						APSV.DataLayer.DBWebCacheExpiry.Save(19333)
					End If
#End If

					' Exceptions go into separate Finalise slots, SqlException fourth and any
					' other fifth, so callers inspect procResult rather than catching.
					procResult.Finalise(deadlockErrorMessage, startTickCount, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					procResult.Finalise(deadlockErrorMessage, startTickCount, Nothing, Nothing, ex, False)
				Catch ex As Exception
					procResult.Finalise(deadlockErrorMessage, startTickCount, Nothing, ex, Nothing, False)
				Finally

					' Assigned in Finally so server messages are kept even when the procedure
					' fails.
					procResult.Information = _infoMessage

					If comm.Connection IsNot Nothing Then
						RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Process-related cache is expired whether or not the procedure succeeded.
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()

				End Try

				Return procResult
			Finally
#If Not NET8_0_OR_GREATER Then
				' The outer Finally hides the hourglass even if building parameters throws.
				APSV.HideDALHourGlass?.Invoke()
#End If
			End Try

		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
