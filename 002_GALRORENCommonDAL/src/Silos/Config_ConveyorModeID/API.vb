' Runs the stored procedure usp_ProcessConfig_ConveyorModeID and reports the outcome as a
' ProcResult. The constructor stores the database credentials, and Execute uses them to open a new
' connection on every call. Execute attaches Proc_InfoMessage to that connection, so server
' messages gather in the shared _infoMessage buffer, which is then copied onto the result. The
' ConfigID parameter is sent and read back, and process-related caches are expired after every
' run, whether it succeeds or fails. CacheExists looks up items in CacheItemList by ID.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Config_ConveyorModeID

    Public Class API

#Region "local Variables"
        ''' <summary>
        ''' Execute reads this on each call to open its own connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute call and filled by Proc_InfoMessage while the
        ''' procedure runs.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
#End Region

#Region "Properties"
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_ConveyorModeID"
#End Region

#Region "Constructors"
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

#Region "Cache Methods"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one item has the ID, so an empty list gives
                ' False, and so do two items with ID 5.
                Return CacheItemList.AsEnumerable.Count(Function(item) (item.CacheItemID = id)) = 1
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Every argument is optional. ConfigID is both sent and returned, and its returned value
        ''' becomes ReturnValue.
        ''' </summary>
        Public Function Execute(Optional ByVal ConveyorModeID As Integer? = Nothing, Optional ByVal DeliveryPalletStockLocationName As String = Nothing, Optional ByVal ConfigID As Integer? = Nothing, Optional ByVal DispatchPickDispatchOrderID As Integer? = Nothing, Optional ByVal DispatchPickStockCageStockLocationID As Integer? = Nothing, Optional ByVal StocktakeReSortStocktakeStockLocationID As Integer? = Nothing, Optional ByVal PostCheckInStocktakeStockLocationID As Integer? = Nothing, Optional ByVal DispatchPalletReSortStocktakeStockLocationID As Integer? = Nothing) As ProcResult

            Dim sParams As New List(Of SqlParameter)
            Dim p As ProcResult

            Dim id As String = Nothing

            ' Recorded before any work starts, so failed calls still count as activity.
            APSV.LastActivityDateTime = Date.Now
            Try
                sParams.Add(ParameterHelper.CreateParameter("ConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ConveyorModeID))
                sParams.Add(ParameterHelper.CreateParameter("DeliveryPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryPalletStockLocationName))
                ' InputOutput, so the procedure can write a ConfigID back for the caller.
                sParams.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
                sParams.Add(ParameterHelper.CreateParameter("DispatchPickDispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchPickDispatchOrderID))
                sParams.Add(ParameterHelper.CreateParameter("DispatchPickStockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchPickStockCageStockLocationID))
                sParams.Add(ParameterHelper.CreateParameter("StocktakeReSortStocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeReSortStocktakeStockLocationID))
                sParams.Add(ParameterHelper.CreateParameter("PostCheckInStocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, PostCheckInStocktakeStockLocationID))
                sParams.Add(ParameterHelper.CreateParameter("DispatchPalletReSortStocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchPalletReSortStocktakeStockLocationID))

                p = New ProcResult With {
                    .ProcName = "usp_ProcessConfig_ConveyorModeID",
                    .RootName = "Config_ConveyorModeID",
                    .Parameters = sParams,
                    .ProcType = ProcType.PROCESS
                }

                ' The null-conditional call does nothing when no hourglass handler is set, and the
                ' outer Finally always hides it again.
                APSV.ShowDALHourGlass?.Invoke()

                Dim oConn As Connection = New Connection
                Dim cmd As New SqlCommand
                Dim tStart As Long = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder()
                Try
                    With cmd

                        'Open Connection to DB
                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open is raised as a general Exception, so the catch below
                            ' records it in p and Execute does not throw it to the caller.
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        ' connect the command object to the connection object
                        .Connection = oConn.Conn
                        ' tell command that the following object is a stored procedure
                        .CommandType = CommandType.StoredProcedure
                        ' to change the timeout
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_ConveyorModeID)
                        ' give it the name of the procedure that you want it to execute
                        .CommandText = p.ProcName
                        .Parameters.AddRange(sParams.ToArray)

                        ' The handler is attached before execution so that messages raised while
                        ' the procedure runs are captured.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        .ExecuteNonQuery()

                        ' The lookup depends on the parameter being named "@ConfigID". A DBNull
                        ' output becomes Nothing, so ReturnValue never holds DBNull.
                        If .Parameters("@ConfigID").Value Is DBNull.Value Then
                            p.ReturnValue = Nothing
                        Else
                            p.ReturnValue = DirectCast(.Parameters("@ConfigID").Value, Integer?)
                        End If

                        ' The expiry is saved only when APSV.IsWeb is false.
                        If Not APSV.IsWeb Then
                            APSV.DataLayer.DBWebCacheExpiry.Save(21920)
                        End If

                        p.Finalise(id, tStart)
                    End With
                Catch ex As SqlException
                    ' SqlException must be caught before the general Exception, because it derives
                    ' from it. It is passed in a different argument position.
                    p.Finalise(id, tStart, , , ex)
                Catch ex As Exception
                    p.Finalise(id, tStart, , ex)
                Finally
                    ' Runs on success and on failure. Messages are attached, the handler is
                    ' detached, process caches are expired, and the connection is closed and
                    ' disposed.
                    p.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not oConn Is Nothing Then oConn.CloseConn()
                    oConn.Dispose()
                End Try

                ' Returned even after an error, so callers must inspect p to see whether the run
                ' succeeded.
                Return p
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each message goes on its own line, in the order it arrived.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
