Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetStatusHistory_Refresh
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "AssetStatusHistory_Refresh"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Sub New(appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult

			Dim resultParameters As New List(Of SqlParameter)
			Dim auditID As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				Dim result As New ProcResult With {
				  .ProcName = "usp_ProcessAssetStatusHistory_Refresh",
				  .RootName = "AssetStatusHistory_Refresh",
				  .Parameters = resultParameters,
				  .ProcType = Enums.ProcType.PROCESS
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim connection As New Connection

				Dim comm As New SqlCommand

				Dim localCallPerfTicks As Long = DateTime.Now.Ticks

				_infoMessage = New StringBuilder
				Try
					If connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)
					comm.Connection = connection.Conn
					comm.CommandType = CommandType.StoredProcedure
					comm.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetStatusHistory_Refresh))
					comm.CommandText = result.ProcName
					comm.Parameters.AddRange(resultParameters.ToArray)

					AddHandler comm.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

					comm.ExecuteNonQuery()

					result.Finalise(auditID,
									localCallPerfTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException

					result.Finalise(auditID,
									localCallPerfTicks, Nothing, Nothing, ex, False)

				Catch ex As Exception

					result.Finalise(auditID,
									localCallPerfTicks, Nothing, ex, Nothing, False)

				Finally
					result.Information = _infoMessage
					If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
					'Expire related/cached objects
					CacheExpiry.ExpireProcessRelatedCache()

					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
				End Try

				Return result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()
			'Nothing to do
		End Sub

	End Class

End Namespace
