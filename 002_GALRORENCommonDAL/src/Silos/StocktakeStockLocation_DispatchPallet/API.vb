' Saves one stocktake stock location record for dispatch pallets through a stored procedure and
' returns the outcome as a ProcResult. Save builds three SQL parameters and opens a connection
' from the credentials given to the constructor. It then runs the procedure, reads the record ID
' back from the input-output parameter, and finalises the result whether the call succeeded or
' failed. Related caches are expired and the connection is closed on every path, and the busy
' indicator shown before the call is hidden in the outer Finally. CacheItemList and CacheExists
' give id lookups over a thread-safe collection of cache entries.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeStockLocation_DispatchPallet
    Public Class API

        ''' <summary>
        ''' Connection details supplied at construction and used by every Save; the class has no
        ''' other route to the database.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "StocktakeStockLocation_DispatchPallet"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached entry has this id, so no match and duplicate
                ' matches both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Save(ByVal StockLocationName As String, ByVal StocktakeID As System.Nullable(Of Integer), ByVal StocktakeStockLocationID As System.Nullable(Of Integer)) As Framework.ProcResult
            Dim SQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim cacheItemJson As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                ' InputOutput, so the procedure receives the ID passed in, which may be Nothing,
                ' and can write back the ID of the saved row for reading after execution.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, StocktakeStockLocationID))
                Dim returnResult As New Framework.ProcResult
                returnResult.ProcName = "usp_SaveStocktakeStockLocation_DispatchPallet"
                returnResult.RootName = "StocktakeStockLocation_DispatchPallet"
                returnResult.Parameters = SQLParameters
                returnResult.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE
                APSV.ShowDALHourGlass?.Invoke()
                Dim _conn As New Framework.Connection
                Dim _sqlComm As Microsoft.Data.SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(_conn.ConnectionError)
                    End If
                    _sqlComm = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = _conn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveStocktakeStockLocation_DispatchPallet),
                        .CommandText = returnResult.ProcName}
                    _sqlComm.Parameters.AddRange(SQLParameters.ToArray)

                    _sqlComm.ExecuteNonQuery()

                    ' A missing ID counts as failure: this exception is caught by the general
                    ' handler below, so the caller gets a finalised result rather than an
                    ' exception.
                    If _sqlComm.Parameters("@StocktakeStockLocationID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for StocktakeStockLocationID")
                    Else
                        returnResult.ReturnValue = _sqlComm.Parameters("@StocktakeStockLocationID").Value
                    End If

                    ' Skipped when APSV.IsWeb is set.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(22085)
                    End If
                    ' cacheItemJson is always Nothing here; the three Finalise calls differ only
                    ' in the exception argument: none on success, the SqlException, or the general
                    ' exception.
                    returnResult.Finalise(cacheItemJson, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                    returnResult.Finalise(cacheItemJson, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    returnResult.Finalise(cacheItemJson, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so related cached lists are expired even
                    ' when the save did not complete.
                    CacheExpiry.ExpireSaveRelatedCache()
                    _conn?.CloseConn()
                    _conn.Dispose()
                End Try

                Return returnResult
            Finally
                ' Outer Finally, so the hourglass is hidden even if building the parameters throws
                ' before the inner Try is reached.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
