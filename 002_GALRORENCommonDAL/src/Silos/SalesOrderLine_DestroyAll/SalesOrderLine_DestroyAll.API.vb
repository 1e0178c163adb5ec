' Runs a stored procedure that takes a date, a stock location name and an inactive flag, and
' returns a ProcResult that describes the outcome. Execute builds the parameters and opens a
' connection with the credentials given to the constructor. It hooks Proc_InfoMessage so server
' messages collect in a shared StringBuilder, then executes the procedure without reading rows.
' Whatever happens, the collected messages are attached to the result, process-related cache is
' expired and the connection is closed. The hourglass show and hide callbacks wrap the whole call.
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DestroyAll

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "caching"
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_DestroyAll"

	''' <summary>
	''' True only when exactly one cached item has this id, so both zero matches and duplicate
	''' matches give False.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Int64) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region 'caching


#Region "Constructor"
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region 'Constructor

#Region "Framework specific code"
	Public Function Execute(
		Optional DestroyedDate As Date? = Nothing,
		Optional StockLocationName As String = Nothing,
		Optional IsMarkAsInactive As Boolean = False
		) As ProcResult
		Dim parameters As New List(Of SqlParameter)
		Dim _connectionError As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			parameters.Add(ParameterHelper.CreateParameter("DestroyedDate", SqlDbType.Date, ParameterDirection.Input, DestroyedDate))
			parameters.Add(ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
			parameters.Add(ParameterHelper.CreateParameter("IsMarkAsInactive", SqlDbType.Bit, ParameterDirection.Input, IsMarkAsInactive))

			Dim rtn As New ProcResult With {
				.ProcName = "usp_ProcessSalesOrderLine_DestroyAll",
				.RootName = "SalesOrderLine_DestroyAll",
				.Parameters = parameters,
				.ProcType = Constants.Enums.ProcType.PROCESS
			}

			APSV.ShowDALHourGlass?.Invoke()

			Dim _conn As New Connection()

			Dim cmd As New SqlCommand
			Dim startTicks As Int64 = Date.Now.Ticks
			' A fresh buffer each call keeps messages from an earlier run out of this result,
			' since Proc_InfoMessage appends to this field.
			_infoMessage = New StringBuilder()
			Try

				' A failed open throws a plain Exception, so it reaches the general Catch and is
				' finalised as a non-SQL error.
				If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(_conn.ConnectionError)
				End If

				cmd.Connection = _conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_DestroyAll)
				cmd.CommandText = rtn.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()

				' The web cache expiry record is saved only outside the web host, and only after
				' the procedure succeeds.
				If Not APSV.IsWeb Then
					APSV.DataLayer.DBWebCacheExpiry.Save(19605)
				End If

				rtn.Finalise(_connectionError, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlException

				' SQL errors go in their own argument slot, separate from the other exceptions in
				' the next Catch.
				rtn.Finalise(_connectionError, startTicks, Nothing, Nothing, ex, False)

			Catch ex As Exception

				rtn.Finalise(_connectionError, startTicks, Nothing, ex, Nothing, False)

			Finally
				' Messages are attached even on failure, so server output stays available for
				' diagnosis.
				rtn.Information = _infoMessage

				If cmd.Connection IsNot Nothing Then
					' The handler is removed before the connection is closed, so no further
					' messages reach this instance's buffer.
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				'-----Start process cache---------------
				CacheExpiry.ExpireProcessRelatedCache()
				'-----End process cache-----------------

				If _conn IsNot Nothing Then
					_conn.CloseConn()
				End If
				_conn.Dispose()

			End Try

			Return rtn
		Finally
			' The hourglass is hidden even when building the parameters throws before the inner
			' Try is reached.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub
#End Region 'Framework specific code

End Class

End Namespace
