' Saves a stock cage location for a stocktake through the stored procedure
' usp_SaveStocktakeStockLocation_StockCage and reports the outcome as a ProcResult. Save opens its
' own connection from the credentials given to the constructor and passes the location ID both in
' and out, so the procedure can hand back the saved ID. Related cache entries are expired whether
' or not the call succeeded. Database and execution failures are recorded in the returned result
' rather than thrown.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL.Constants.Enums

Namespace Silos.StocktakeStockLocation_StockCage
    Public Class API


#Region " Enums, Properties, Members ... "
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe collection; CacheExists only reads it and never takes items out.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StocktakeStockLocation_StockCage"


        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Counts every match instead of stopping at the first, so an ID held twice reports
                ' False, just like an absent one.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region " Final ... "


        ''' <summary>
        ''' Represents usp_SaveStocktakeStockLocation_StockCage
        ''' </summary>
        Public Function Save(ByVal StocktakeID As Integer?, ByVal StocktakeStockLocationID As Integer?, ByVal StockLocationName As String) As ProcResult

            Dim pl As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim err As String = Nothing
            ' Stamped before any work, so even a failed save counts as activity.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                pl.Add(ParameterHelper.CreateParameter("StocktakeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, StocktakeID))
                ' Sent in and then read back after execution as the saved row's ID.
                pl.Add(ParameterHelper.CreateParameter("StocktakeStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, StocktakeStockLocationID))
                pl.Add(ParameterHelper.CreateParameter("StockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, StockLocationName))

                Dim res As New ProcResult With {
                    .ProcName = "usp_SaveStocktakeStockLocation_StockCage",
                    .RootName = "StocktakeStockLocation_StockCage",
                    .Parameters = pl,
                    .ProcType = ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim dbCon As New Connection
                Dim sc As Microsoft.Data.SqlClient.SqlCommand
                ' Start time in ticks, handed to every Finalise call below.
                Dim st As Long = DateTime.Now.Ticks

                Try

                    ' A failed open becomes an exception, so it lands in the general Catch and is
                    ' finalised like any other error.
                    If Not dbCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New System.Exception(dbCon.ConnectionError)
                    End If

                    sc = New Microsoft.Data.SqlClient.SqlCommand
                    sc.Connection = dbCon.Conn
                    sc.CommandType = System.Data.CommandType.StoredProcedure
                    sc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStocktakeStockLocation_StockCage)
                    sc.CommandText = res.ProcName
                    sc.Parameters.AddRange(pl.ToArray)
                    sc.ExecuteNonQuery()

                    ' StocktakeStockLocation_StockCage save procedures always return a single int value for the Object ID
                    If sc.Parameters("@StocktakeStockLocationID").Value Is DBNull.Value Then
                        Throw New System.Exception("No value was returned for StocktakeStockLocationID")
                    Else
                        res.ReturnValue = DirectCast(sc.Parameters("@StocktakeStockLocationID").Value, System.Int32?)
                    End If

                    ' Only non-web hosts call DBWebCacheExpiry.Save after a successful save.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20788)

                    res.Finalise(err, st)

                Catch sqle As Microsoft.Data.SqlClient.SqlException
                    res.Finalise(err, st, Nothing, Nothing, sqle)
                Catch ex As System.Exception
                    res.Finalise(err, st, Nothing, ex)
                Finally
                    ' Runs on success and failure alike, so cache expiry and closing the
                    ' connection never depend on the procedure succeeding.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If dbCon IsNot Nothing Then
                        dbCon.CloseConn()
                    End If
                    dbCon.Dispose()
                End Try

                Return res

            Finally
                ' The outer block has no Catch, so an exception while building parameters still
                ' reaches the caller, but the hourglass is hidden either way.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class
End Namespace
