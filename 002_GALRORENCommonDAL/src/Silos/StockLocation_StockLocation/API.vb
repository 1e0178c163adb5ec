' Saves one stock location row through a stored procedure and returns a ProcResult that describes
' the outcome. Save builds the parameter list, opens a connection with the credentials given to
' the constructor, runs the procedure and reads back the StockLocationID that the procedure writes
' into its input-output parameter. Failures inside the connection block are not rethrown; they are
' recorded on the returned result through Finalise. After each attempt, related cache entries are
' expired and the busy indicator is hidden. CacheExists answers questions against the shared
' CacheItemList.
Namespace Silos.StockLocation_StockLocation

	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
		Friend Property CacheName As String = "StockLocation_StockLocation"

		''' <summary>
		''' True only when exactly one cached item has this ID, so both zero matches and duplicates
		''' give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Save(ByVal IsActive As Boolean, ByVal LocationID As Integer?, ByVal StockLocationID As Integer?, ByVal StockLocationName As String, ByVal IsExcludeFromStorageInvoicing As Boolean) As DAL.Framework.ProcResult
			Dim pList = New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim result As DAL.Framework.ProcResult
			Dim errorMsg As String = Nothing
			GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
			Try
				pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsActive))
				pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", Data.SqlDbType.Int, Data.ParameterDirection.Input, LocationID))
				' Because the direction is InputOutput, a caller can pass Nothing for a new row
				' and get back the ID the procedure assigns.
				pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, StockLocationID))
				pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, StockLocationName))
				pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsExcludeFromStorageInvoicing", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsExcludeFromStorageInvoicing))

				result = New DAL.Framework.ProcResult With {.ProcName = "usp_SaveStockLocation_StockLocation", .RootName = "StockLocation_StockLocation", .Parameters = pList, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

				GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
				Dim conn As New DAL.Framework.Connection
				Dim sqlCommand As Microsoft.Data.SqlClient.SqlCommand
				Dim t0 As Long = DateTime.Now.Ticks

				Try

					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

						sqlCommand = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_SaveStockLocation_StockLocation), .CommandText = result.ProcName}
						sqlCommand.Parameters.AddRange(pList.ToArray)
						sqlCommand.ExecuteNonQuery()

						' A null output means the save gave no ID, so it becomes an exception and
						' is reported by the general handler below.
						If sqlCommand.Parameters("@StockLocationID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for StockLocationID")
						End If

						result.ReturnValue = DirectCast(sqlCommand.Parameters("@StockLocationID").Value, Integer?)

						' Only non-web callers record this cache expiry entry.
						If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17896)

						' t0 was taken before the connection opened, so Finalise can time the
						' whole call.
						result.Finalise(errorMsg, t0, Nothing, Nothing, Nothing, False)

					Else
						' A failed open becomes an exception that carries the connection's
						' message, and it is reported like any other failure.
						Throw New Exception(conn.ConnectionError)
					End If

				Catch sqlEx As Microsoft.Data.SqlClient.SqlException
					' SQL errors go to a different Finalise argument than other exceptions.
					result.Finalise(errorMsg, t0, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception
					result.Finalise(errorMsg, t0, Nothing, ex, Nothing, False)

				Finally
					' This runs after both success and failure, so caches are expired even when
					' the save failed.
					Call CacheExpiry.ExpireSaveRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()

				End Try
			Finally
				' The outer Finally hides the indicator even when building the parameters threw;
				' that exception is not caught and reaches the caller.
				GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

			Return result

		End Function

	End Class

End Namespace
