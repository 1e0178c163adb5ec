' Runs the stored procedure usp_ProcessStockLocation_BatchAddHandlingUnit with six parameters and
' returns its outcome as a ProcResult. Execute builds the parameter list, opens a connection with
' the credentials given at construction, runs the procedure as a non-query, and returns the
' InputOutput HandlingUnitStockLocationID as the result's return value. Server info messages are
' collected by Proc_InfoMessage into a StringBuilder that Execute creates anew on each call and
' attaches to the result. The hourglass callbacks bracket the whole call, and process-related
' cache expiry runs in the Finally whether or not the procedure succeeds.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.StoredProcedure.DataLayer
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_BatchAddHandlingUnit
    Public Class API


        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_BatchAddHandlingUnit"

        ''' <summary>
        ''' True only when exactly one cached item has this id, so both no match and duplicate ids
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item As GALROREN.Common.DAL.Framework.CacheItem
                        In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <param name="ConsignmentClientID">Param_ConsignmentClientID</param>
        ''' <param name="HandlingUnitCount">Param_HandlingUnitCount</param>
        ''' <param name="IsInternal">Param_IsInternal</param>
        ''' <param name="LocationID">Param_LocationID</param>
        ''' <param name="ParentStockLocationID">Param_ParentStockLocationID</param>
        ''' <param name="HandlingUnitStockLocationID">Param_HandlingUnitStockLocationID</param>
        Public Overloads Function Execute(Optional ByVal ConsignmentClientID As Int32? = Nothing,
                    Optional ByVal HandlingUnitCount As Int32? = Nothing,
                    Optional ByVal IsInternal As Boolean = False,
                    Optional ByVal LocationID As Int32? = Nothing,
                    Optional ByVal ParentStockLocationID As Int32? = Nothing,
                    Optional ByVal HandlingUnitStockLocationID As Int32? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim extraHeaderInfo As String = Nothing
            ' Activity time is stamped before any work, so even a call that later fails counts as
            ' activity.
            APSV.LastActivityDateTime = Date.Now

            Dim result As ProcResult = Nothing

            Try

                parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
                parameters.Add(ParameterHelper.CreateParameter("HandlingUnitCount", SqlDbType.Int, ParameterDirection.Input, HandlingUnitCount))
                parameters.Add(ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ParentStockLocationID", SqlDbType.Int, ParameterDirection.Input, ParentStockLocationID))
                ' InputOutput lets the procedure write back the handling unit stock location id;
                ' the value passed in, or null, is sent first.
                parameters.Add(ParameterHelper.CreateParameter("HandlingUnitStockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, HandlingUnitStockLocationID))

                result = New ProcResult With {
                        .ProcName = "usp_ProcessStockLocation_BatchAddHandlingUnit",
                        .RootName = "StockLocation_BatchAddHandlingUnit",
                        .Parameters = parameters,
                        .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn = New Connection
                Dim command = New SqlCommand
                Dim startTicks = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder
                Try
                    ' A failed open leads to the Throw below, which the generic Exception handler
                    ' catches, so the connection error is reported through the result instead of
                    ' reaching the caller.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        command.Connection = conn.Conn
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessStockLocation_BatchAddHandlingUnit)
                        command.CommandText = result.ProcName
                        command.Parameters.AddRange(parameters.ToArray)


                        ' The handler is attached before execution so messages raised while the
                        ' procedure runs are captured; it is detached in the Finally.
                        AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage


                        command.ExecuteNonQuery()

                        ' A database null becomes Nothing; any other value is cast to a nullable
                        ' Int32. For example, an output of 42 gives a ReturnValue of 42.
                        If command.Parameters("@HandlingUnitStockLocationID").Value Is DBNull.Value Then result.ReturnValue = Nothing Else result.ReturnValue = DirectCast(command.Parameters("@HandlingUnitStockLocationID").Value, Int32?)


                        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20229)
                        result.Finalise(extraHeaderInfo, startTicks, Nothing, Nothing, Nothing, False)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If

                Catch sqlEx As SqlException
                    ' SQL errors and other errors go into different Finalise arguments, and in
                    ' both cases the method returns the result rather than throwing.
                    result.Finalise(extraHeaderInfo, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    result.Finalise(extraHeaderInfo, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Messages are attached even on failure, so server output that came before an
                    ' error stays available.
                    result.Information = _infoMessage
                    If Not command.Connection Is Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each server message as a line; it relies on Execute creating the builder before
        ''' the handler is attached.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class
End Namespace
