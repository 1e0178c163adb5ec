' Runs the usp_ProcessForeignAssetActionImport_DeleteInvalid stored procedure once per Execute
' call and returns a ProcResult with timing, errors and any server info messages. Execute opens a
' connection with the constructor credentials and attaches Proc_InfoMessage to gather messages
' into _infoMessage. It then executes without reading rows. In its Finally it copies the messages
' to the result, detaches the handler and clears the caches of related silos through CacheExpiry.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports System.Linq.Dynamic.Core
Imports System.Collections.Concurrent

Namespace Silos.ForeignAssetActionImport_DeleteInvalid
    Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' The cache collection
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		''' <summary>
		''' The cache name
		''' </summary>
		Friend Property CacheName As String = "ForeignAssetActionImport_DeleteInvalid"

		''' <summary>
		''' Checks if an item exists in cache for the specified id.
		''' </summary>
		Public Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Same single-match rule as the list silos: zero or several entries with the id
				' give False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Buffer for server info messages; Execute replaces it before attaching the handler, so
		''' each call starts empty.
		''' </summary>
		Private _infoMessage As Text.StringBuilder

		''' <summary>
		''' Executes the sp and returns a result object.
		''' </summary>
		''' <param name="ConsignmentClientID">The consignment client id.</param>
		Public Function Execute(Optional ByVal ConsignmentClientID As Integer? = Nothing) As ProcResult
			Dim sqlParamList As New List(Of SqlParameter)
			Dim connectionError As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now

			Try
				'Add the parameters
				sqlParamList.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

				Dim retVal As New ProcResult() With {
						.ProcName = "usp_ProcessForeignAssetActionImport_DeleteInvalid",
						.RootName = "ForeignAssetActionImport_DeleteInvalid",
						.Parameters = sqlParamList,
						.ProcType = Constants.Enums.ProcType.PROCESS
					}

				APSV.ShowDALHourGlass?.Invoke()
				Dim Conn As New Connection
				Dim Cmd As New SqlCommand
				Dim startTimeTicks As Long = DateTime.Now.Ticks

				_infoMessage = New Text.StringBuilder
				Try
					'Open the connection
					If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(Conn.ConnectionError)
					End If

					Cmd.Connection = Conn.Conn
					Cmd.CommandType = CommandType.StoredProcedure
					Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessForeignAssetActionImport_DeleteInvalid)
					Cmd.CommandText = retVal.ProcName

					'Add the parameters
					Cmd.Parameters.AddRange(sqlParamList.ToArray())

					' The handler is attached to the open connection just before execution so
					' messages raised by the procedure are captured.
					AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					Cmd.ExecuteNonQuery()
					retVal.Finalise(connectionError, startTimeTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					retVal.Finalise(connectionError, startTimeTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					retVal.Finalise(connectionError, startTimeTicks, Nothing, ex, Nothing, False)
				Finally
					retVal.Information = _infoMessage

					If Cmd.Connection IsNot Nothing Then
						RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					'Expire cache that might be impacted by this process
					CacheExpiry.ExpireProcessRelatedCache()

					If Conn IsNot Nothing Then
						Conn.CloseConn()
					End If

					Conn.Dispose()
				End Try

				'Return the result
				Return retVal
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Collects info messages from the stored procedures.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			' Each message is added as its own line, in the order the connection raises them.
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class
End Namespace
