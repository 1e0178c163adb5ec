' Saves one link between a stocktake and a stock location through
' usp_SaveStocktakeStockLocation_StockLocation and reports the outcome as a ProcResult. The
' constructor stores the credentials that Save uses to open its own connection, and sets up the
' empty cache list and name that the indexer reads. Save builds three integer parameters, runs the
' procedure and reads the identifier back from the InputOutput parameter. Then, in a Finally, it
' expires save-related cache and closes the connection. The DAL hourglass is shown before
' connecting and hidden in the outer Finally, so it is hidden even when Save fails.
Imports System.Collections.Concurrent
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_StockLocation
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"

        Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem)

        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item has CacheItemID equal to id; no match and several
        ''' matches both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of DAL.Framework.CacheItem)
            CacheName = "StocktakeStockLocation_StockLocation"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Save"

        ''' <summary>
        ''' The third argument goes in and comes back through an InputOutput parameter, and its
        ''' returned value becomes p.ReturnValue.
        ''' </summary>
        Public Function Save(ByVal StockLocationID As Integer?,
            ByVal StocktakeID As Integer?,
            ByVal StocktakeStockLocationID As Integer?) As ProcResult

            Dim Parameters As New List(Of SqlParameter)
            Dim ExceptionGUID As String = Nothing

            APSV.LastActivityDateTime = Date.Now  'set to stop timers kicking in

            Try

                Parameters.Add(ParameterHelper.CreateParameter("StockLocationID",
                    SqlDbType.Int,
                    ParameterDirection.Input,
                    StockLocationID))
                Parameters.Add(ParameterHelper.CreateParameter("StocktakeID",
                    SqlDbType.Int,
                    ParameterDirection.Input,
                    StocktakeID))
                Parameters.Add(ParameterHelper.CreateParameter("StocktakeStockLocationID",
                    SqlDbType.Int,
                    ParameterDirection.InputOutput,
                    StocktakeStockLocationID))
                Dim p As New ProcResult() With {.ProcName = "usp_SaveStocktakeStockLocation_StockLocation",
                    .RootName = "StocktakeStockLocation_StockLocation",
                    .Parameters = Parameters,
                    .ProcType = Enums.ProcType.SAVE}

                APSV.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim SQLComm As SqlCommand
                Dim TickStart As Long = Date.Now.Ticks

                Try

                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    SQLComm = New SqlCommand With {.Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveStocktakeStockLocation_StockLocation),
                        .CommandText = p.ProcName}

                    SQLComm.Parameters.AddRange(Parameters.ToArray)
                    SQLComm.ExecuteNonQuery()
                    ' A null output is turned into an exception, so the general Exception Catch
                    ' below records it as a failure instead of returning a Nothing identifier.
                    If SQLComm.Parameters("@StocktakeStockLocationID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for StocktakeStockLocationID")
                    End If
                    p.ReturnValue = DirectCast(SQLComm.Parameters("@StocktakeStockLocationID").Value, Integer?)
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20800)  'puts the web object as expired so the app updates

                    p.Finalise(ExceptionGUID, TickStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException and other exceptions go to different Finalise arguments, so p
                    ' records which kind of failure happened; neither Catch rethrows.
                    p.Finalise(ExceptionGUID, TickStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    p.Finalise(ExceptionGUID, TickStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs after success or failure, so save-related cache is expired whatever the
                    ' outcome.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try

                Return p

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
