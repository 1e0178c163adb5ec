' Runs the usp_ProcessStocktakeStockLocation_HandlingUnit stored procedure once per Execute call
' and reports the outcome as a ProcResult. Execute builds the two optional integer parameters,
' opens a connection with the credentials given to the constructor and gathers SQL info messages
' through Proc_InfoMessage into a per-instance buffer. Related caches are expired and the
' connection closed whether the proc succeeds or fails.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_HandlingUnit

    Public Class API

#Region " Declarations "

        ''' <summary>Provides access to SQL application database connection details.</summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>Gets a value indicating whether a valid cache exists for the given object ID.</summary>
        ''' <remarks>No cache should exist for obects that get deleted.</remarks>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the id: no entry gives False, and
                ' two entries with id 7 also give False because Count is 2.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage, so two overlapping
        ''' Execute calls on one instance would share it.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region " Properties "

        ''' <summary>Gets/sets the cached saved search results.</summary>
        Friend Property CacheItemList As New BlockingCollection(Of DAL.Framework.CacheItem)

        ''' <summary>Gets/sets the name of the procesing cache associated with a proc execution.</summary>
        Friend Property CacheName As String = "StocktakeStockLocation_HandlingUnit"

#End Region

#Region " Constructor "

        ''' <summary>Initializes the API instance.</summary>
        ''' <param name="appDbCredentials">Provides access to SQL application database connection details.</param>
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Public Procedures "

        Public Function [Execute](Optional HandlingUnitStockLocationID As Integer? = Nothing, Optional StocktakeID As Integer? = Nothing) As DAL.Framework.ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim _connectionError As String = Nothing
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("HandlingUnitStockLocationID", SqlDbType.Int, ParameterDirection.Input, HandlingUnitStockLocationID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                Dim procResult As New DAL.Framework.ProcResult With {.ProcName = "usp_ProcessStocktakeStockLocation_HandlingUnit", .RootName = "StocktakeStockLocation_HandlingUnit", .Parameters = sqlParams, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                ' The null-conditional call lets hosts leave the hook unset; the matching
                ' HideDALHourGlass sits in the outer Finally so it runs even if building
                ' parameters throws.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New DAL.Framework.Connection
                Dim sqlCmd As New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                _infoMessage = New StringBuilder()
                Try
                    ' A failed open is turned into an exception so it lands in the general Catch
                    ' and is recorded by Finalise rather than propagated to the caller.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    sqlCmd.Connection = conn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessStocktakeStockLocation_HandlingUnit)
                    sqlCmd.CommandText = procResult.ProcName
                    sqlCmd.Parameters.AddRange(sqlParams.ToArray)
                    ' Attached before ExecuteNonQuery so PRINT and low-severity messages raised
                    ' while the proc runs reach _infoMessage.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()
                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Only a non-web host records this fixed id in DBWebCacheExpiry, and only
                        ' after the proc returns without throwing.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21549)
                    End If
                    procResult.Finalise(_connectionError, startTicks)
                Catch ex As SqlException
                    ' SqlException is caught before the general Exception because it derives from
                    ' it; reversing the order would send SQL errors to the generic slot of
                    ' Finalise.
                    procResult.Finalise(_connectionError, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(_connectionError, startTicks, , ex)
                Finally
                    ' Runs on success and failure alike, so the messages collected up to a
                    ' failure, the handler removal and the cache expiry always happen.
                    procResult.Information = _infoMessage
                    If Not sqlCmd.Connection Is Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
