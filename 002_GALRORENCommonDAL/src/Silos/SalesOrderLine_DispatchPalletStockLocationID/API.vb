' Runs the stored procedure usp_ProcessSalesOrderLine_DispatchPalletStockLocationID with four
' optional inputs and returns a ProcResult describing the outcome. Execute builds the parameter
' list and opens a fresh connection from the stored credentials. It attaches an InfoMessage
' handler that collects server messages into a per-call StringBuilder, then runs the procedure
' without reading any rows. Failures inside the execution block are not rethrown but handed to
' ProcResult.Finalise. Cache expiry and the hour-glass callbacks run whether or not the procedure
' succeeded.
Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DispatchPalletStockLocationID
	Public Class API

#Region "Private Variables"

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As System.Text.StringBuilder
        
#End Region


#Region "Public Properties"

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_DispatchPalletStockLocationID"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Uses Count = 1, so an id present more than once reports False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(appDbCredentials As AppDBCredentials)

			_appDbCredentials = appDbCredentials




		End Sub

#End Region


#Region "Silo Methods"

		Public Function Execute(Optional ByVal DispatchOrderID? As Integer = Nothing, Optional ByVal DispatchPalletStockLocationName As String = Nothing, Optional ByVal LocationID? As Integer = Nothing, Optional ByVal StockCageStockLocationID? As Integer = Nothing) As ProcResult



			Dim objParameters As New List(Of SqlParameter)

			Dim cacheKey As String = Nothing

			' Stamped before any work, so a failed call still counts as activity.
			APSV.LastActivityDateTime = DateTime.Now
			Try
				objParameters.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
				objParameters.Add(ParameterHelper.CreateParameter("DispatchPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DispatchPalletStockLocationName))
				objParameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
				objParameters.Add(ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID))


				Dim objRes As ProcResult = New ProcResult() With {.ProcName = "usp_ProcessSalesOrderLine_DispatchPalletStockLocationID", .RootName = "SalesOrderLine_DispatchPalletStockLocationID", .Parameters = objParameters, .ProcType = Enums.ProcType.PROCESS}

				APSV.ShowDALHourGlass?.Invoke()
				Dim oConn As Connection = New Connection()
				Dim oCmd As New SqlCommand()

				Dim ticks As Long = DateTime.Now.Ticks
				' Replaced on every call so messages from an earlier call are not carried into
				' this result.
				_infoMessage = New Text.StringBuilder
				Try
					' A failed open raises a general Exception carrying the connection's error
					' text, which the second Catch below reports.
					If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(oConn.ConnectionError)
					End If
					oCmd.Connection = oConn.Conn
					oCmd.CommandType = CommandType.StoredProcedure
					oCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_DispatchPalletStockLocationID)
					oCmd.CommandText = objRes.ProcName
					oCmd.Parameters.AddRange(objParameters.ToArray())
					AddHandler oCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					oCmd.ExecuteNonQuery()

					' Skipped when running under the web host.
					If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20668)

					objRes.Finalise(cacheKey, ticks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					objRes.Finalise(cacheKey, ticks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					objRes.Finalise(cacheKey, ticks, Nothing, ex, Nothing, False)
				Finally

					objRes.Information = _infoMessage

					' Detaches the handler so the connection stops writing into this instance's
					' builder.
					If oCmd.Connection IsNot Nothing Then
						RemoveHandler oCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If


					' Runs on failure as well as success, so related caches are expired even when
					' the procedure errors.
					CacheExpiry.ExpireProcessRelatedCache()


					If Not (oConn Is Nothing) Then

						oConn.CloseConn()

					End If
					oConn.Dispose()
					oCmd.Dispose()
				End Try

				Return objRes
			Finally

				' The outer Finally hides the hour glass even if building parameters throws, since
				' that happens outside the inner Try.
				APSV.HideDALHourGlass?.Invoke()


			End Try

		End Function
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			' SqlClient raises this for informational server output such as PRINT, so messages
			' arrive in the order the server sends them.
			_infoMessage.AppendLine(e.Message)
		End Sub


#End Region

	End Class
End Namespace
