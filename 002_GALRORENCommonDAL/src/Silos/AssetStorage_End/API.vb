' Runs the usp_ProcessAssetStorage_End stored procedure once per Execute call. Execute builds its
' four parameters, opens a connection with the credentials given to the constructor, and runs the
' procedure. It then reads the AssetCount output back as the result's ReturnValue and passes any
' error to ProcResult.Finalise. Server info messages raised during the call are gathered through
' Proc_InfoMessage into _infoMessage and attached to the result. After every attempt, successful
' or not, CacheExpiry empties the related caches and the connection is closed. The hourglass
' callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetStorage_End

Public Class API


	Private ReadOnly _appDbCredentials As AppDBCredentials

	#Region "CacheItems"

	''' <summary>
	''' Replaced at the start of each Execute and filled by Proc_InfoMessage, so it holds only the
	''' messages from the latest call on this instance.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "AssetStorage_End"

	#End Region

	#Region "Constructors"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function Execute(
	       Optional ByVal SalesOrderLineID As Integer? = Nothing,
	       Optional ByVal AssetCount As Integer? = Nothing,
	       Optional ByVal StockCageStockLocationName As String = Nothing,
	       Optional ByVal LocationID As Integer? = Nothing) As ProcResult

		Dim parameterList As New List(Of SqlParameter)
		Dim referrer As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			parameterList.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
			' AssetCount goes in and comes back; the value the procedure leaves in it is read
			' through the @AssetCount lookup below.
			parameterList.Add(ParameterHelper.CreateParameter("AssetCount", SqlDbType.Int, ParameterDirection.InputOutput, AssetCount))
			parameterList.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
			parameterList.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))

			Dim procResult As New ProcResult With {
					.ProcName = "usp_ProcessAssetStorage_End",
					.RootName = "AssetStorage_End",
					.Parameters = parameterList,
					.ProcType = Enums.ProcType.PROCESS
			}

			APSV.ShowDALHourGlass?.Invoke()
			Dim conn As New GALROREN.Common.DAL.Framework.Connection
			Dim sprocComm As New SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks
			_infoMessage = New StringBuilder
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If
				sprocComm.Connection = conn.Conn
				sprocComm.CommandType = CommandType.StoredProcedure
				sprocComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetStorage_End)
				sprocComm.CommandText = procResult.ProcName
				sprocComm.Parameters.AddRange(parameterList.ToArray)
				AddHandler sprocComm.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
				sprocComm.ExecuteNonQuery()
				' A database NULL in the output becomes Nothing; otherwise the boxed integer is
				' unboxed as Integer?, so an output of 12 gives a ReturnValue of 12.
				If sprocComm.Parameters("@AssetCount").Value Is DBNull.Value Then
					procResult.ReturnValue = Nothing
				Else
					procResult.ReturnValue = DirectCast(sprocComm.Parameters("@AssetCount").Value, Integer?)
				End If
				' Only non-web callers record a web cache expiry, using a fixed code; web callers
				' skip this step.
				If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17127)
				procResult.Finalise(referrer, startTicks, Nothing, Nothing, Nothing, False)
			Catch ex As SqlException
				' A SqlException goes into Finalise's fifth argument and any other exception into
				' the fourth. Neither is rethrown, so callers learn of a failure only through the
				' returned ProcResult.
				procResult.Finalise(referrer, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				procResult.Finalise(referrer, startTicks, Nothing, ex, Nothing, False)
			Finally
				procResult.Information = _infoMessage
				If sprocComm.Connection IsNot Nothing Then
					RemoveHandler sprocComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				CacheExpiry.ExpireProcessRelatedCache()
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Execute = procResult
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

		_infoMessage.AppendLine(e.Message)

	End Sub

	#End Region

	#Region "Cache"

	Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one item has the id; no match and a duplicate id both give
			' False.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	#End Region

End Class

End Namespace
