' Deletes a stock location through a stored procedure and reports the outcome in a ProcResult
' instead of throwing database errors. Delete builds one Int parameter, opens a connection with
' the credentials given to the constructor, and runs the procedure with a timeout looked up for
' it. It then passes either success or the caught exception to Finalise. Whether or not the delete
' succeeds, related caches are expired and the connection is closed. The class also keeps a
' blocking list of cache items and an indexer that reports whether an ID is cached.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports System.Data
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation

    Public Class API

        Private ReadOnly _AppDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "StockLocation"

        ''' <summary>
        ''' Returns True only when exactly one cached item carries the ID, so no match and duplicate
        ''' matches both give False. As the default property it is read as api(id).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As Framework.CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _AppDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' StockLocationID may be Nothing and is passed to the parameter unchanged. Connection and
        ''' SQL failures come back inside the returned ProcResult rather than being thrown.
        ''' </summary>
        Public Function Delete(StockLocationID As Integer?) As ProcResult
            Dim _Parameters As New List(Of SqlParameter)
            Dim ErrorMessage As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                _Parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

                Dim _ProcResult As New ProcResult With {
                    .ProcName = "usp_DeleteStockLocation",
                    .RootName = "StockLocation",
                    .Parameters = _Parameters,
                    .ProcType = Enums.ProcType.DELETE}

                ' The outer Finally hides the hourglass on every exit path, including failures.
                APSV.ShowDALHourGlass?.Invoke()

                Dim _Connection As New Connection
                ' Ticks are taken before the connection opens, so the timing given to Finalise
                ' covers both the connect and the execute.
                Dim _StartTicks As Long = Date.Now.Ticks

                Try

                    ' OpenConn signals failure by returning False. Throwing here sends that
                    ' failure to the general catch, so its message ends up in the ProcResult.
                    If _Connection.OpenConn(_AppDbCredentials.Server, _AppDbCredentials.Database, _AppDbCredentials.UserName, _AppDbCredentials.Password) = False Then
                        Throw New System.Exception(_Connection.ConnectionError)
                    End If

                    Dim _Command As New SqlCommand With {
                        .Connection = _Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteStockLocation),
                        .CommandText = _ProcResult.ProcName}

                    _Command.Parameters.AddRange(_Parameters.ToArray)

                    _Command.ExecuteNonQuery()

                    ' The web cache expiry entry is saved only when the caller is not running in
                    ' web mode.
                    If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16177)

                    _ProcResult.Finalise(ErrorMessage, _StartTicks, Nothing, Nothing, Nothing, False)

                Catch e As SqlException
                    ' SqlException is passed in its own argument slot, separate from the general
                    ' exception handled in the next catch.
                    _ProcResult.Finalise(ErrorMessage, _StartTicks, Nothing, Nothing, e, False)
                Catch ex As System.Exception
                    _ProcResult.Finalise(ErrorMessage, _StartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Because this sits in Finally, related caches are expired even when the
                    ' delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If _Connection IsNot Nothing Then _Connection.CloseConn()
                    _Connection.Dispose()
                End Try

                Return _ProcResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
