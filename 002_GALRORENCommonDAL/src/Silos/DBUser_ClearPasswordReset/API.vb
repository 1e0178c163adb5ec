Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_ClearPasswordReset
	Partial Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
#Region "Info Messages"
#Disable Warning CA1051 ' Do not declare visible instance fields
		Private _infoMessage As StringBuilder
#Enable Warning CA1051 ' Do not declare visible instance fields
#End Region
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "DBUser_ClearPasswordReset"
		Public Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this id; no match or duplicates both
				' give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
		Public Sub New(appDbCredentials As AppDBCredentials)
			MyBase.New()
			Me._appDbCredentials = appDbCredentials
		End Sub
		Public Function Execute() As ProcResult
			' Define proc call name & associated parameter list
			Dim proc As ProcResult
			' Left empty; this procedure is called without parameters.
			Dim params = New List(Of SqlParameter)
			Dim procCrash As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now
			Try
				proc = New ProcResult  'Composite call to the proc to tag for RalnoRo Proc Monitoring
				With proc
					.ProcName = "usp_System_ProcessDBUser_ClearPasswordReset" 'Specify the corresponding DB stored procedure to be run
					.RootName = "DBUser_ClearPasswordReset"
					.Parameters = params
					.ProcType = DAL.Constants.Enums.ProcType.PROCESS
				End With

				APSV.ShowDALHourGlass?.Invoke()
				' Define a connection
				Dim conn As New DAL.Framework.Connection
				' Instantiate a command for the connection
				Dim cmd As New SqlCommand
				' Started before the connection opens, so the recorded time includes connecting.
				Dim startTicks As Long = DateTime.Now.Ticks 'Start the timer, just for the info of it.
				' Refresh the info messages
				_infoMessage = New StringBuilder
				Try
					' Open a connection
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						' A failed open is turned into an exception so the general catch below
						' records it on the result instead of it reaching the caller.
						Throw New Exception(conn.ConnectionError)
					End If
					' Set up the command object to run the process
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_System_ProcessDBUser_ClearPasswordReset)
					cmd.CommandText = proc.ProcName
					cmd.Parameters.AddRange(params.ToArray)
#Region "Info Messages"
					' And subscribe to info messages
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
#End Region
					' Run the command
					cmd.ExecuteNonQuery()
					If Not APSV.IsWeb Then
						APSV.DataLayer.DBWebCacheExpiry.Save(21279)
					End If
					proc.Finalise(procCrash, startTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					proc.Finalise(procCrash, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					proc.Finalise(procCrash, startTicks, Nothing, ex, Nothing, False)
				Finally
					proc.Information = _infoMessage
					' cmd.Connection is still Nothing if opening failed before it was assigned, so
					' only detach when a handler could have been added.
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

			Return proc

		End Function
		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
