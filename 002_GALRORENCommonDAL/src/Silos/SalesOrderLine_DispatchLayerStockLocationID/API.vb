' Runs one stored procedure that processes a sales order line's dispatch layer stock location, and
' returns its outcome as a ProcResult. Execute builds nine parameters, and for a web user it first
' passes two security lookups. It then opens a connection, runs the procedure and reads
' StockLocationStatusID back as the return value. Proc_InfoMessage gathers the server's
' informational messages into _infoMessage, which Execute recreates on each call and attaches to
' the result. Process-related caches are expired after every execution attempt, whether it
' succeeded or not.
Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_DispatchLayerStockLocationID

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared between Execute and Proc_InfoMessage; the handler appends to it while the command
        ''' runs, and the Finally block copies it into proc.Information.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_DispatchLayerStockLocationID"

#Disable Warning BC42105, BC42106, BC41999, BC42301, BC36909, BC42353, BC42355
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one item carries the id, so both a missing id and a
                ' duplicated id give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#Enable Warning BC42105, BC42106, BC41999, BC42301, BC36909, BC42353, BC42355

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute( _
                    Optional DispatchLayerStockLocationName As String = Nothing, _
                    Optional DispatchPalletStockLocationName As String = Nothing, _
                    Optional LocationID As Integer? = Nothing, _
                    Optional SalesOrderLineID As Integer? = Nothing, _
                    Optional DispatchOrderID As Integer? = Nothing, _
                    Optional StockLocationStatusID As Integer? = Nothing, _
                    Optional WebUID As Integer? = Nothing, _
                    Optional ScreenConveyorModeID As Integer? = Nothing, _
               Optional ScreenStockCageStockLocationID As Integer? = Nothing _
               ) As ProcResult


            Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            Dim webCompositeUsername As String = Nothing
            ' Stamped before any check, so even calls that return early count as activity.
            APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchLayerStockLocationName", SqlDbType.VarChar, , DispatchLayerStockLocationName))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchPalletStockLocationName", SqlDbType.VarChar, , DispatchPalletStockLocationName))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, , LocationID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, , SalesOrderLineID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, , DispatchOrderID))
                ' The only InputOutput parameter: the caller's value is sent, and whatever the
                ' procedure leaves in it becomes proc.ReturnValue.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationStatusID", SqlDbType.Int, ParameterDirection.InputOutput, StockLocationStatusID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, , WebUID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScreenConveyorModeID", SqlDbType.Int, , ScreenConveyorModeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScreenStockCageStockLocationID", SqlDbType.Int, , ScreenStockCageStockLocationID))

                Dim proc As ProcResult = New ProcResult() With {.ProcName = "usp_ProcessSalesOrderLine_DispatchLayerStockLocationID", .RootName = "SalesOrderLine_DispatchLayerStockLocationID", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                ' A web caller without WebUID gets a result finalised with the last flag True, and
                ' no database work is done.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    proc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return proc
                End If

                Dim cacheItem As CacheItem

                ' Without WebUID outside the web, both checks are skipped. With one, the user
                ' lookup must succeed, and the role check with key 523 must succeed and return
                ' rows. Otherwise the call stops with an error.
                If WebUID.HasValue Then
                    cacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cacheItem.Success Then
                        proc.Finalise(webCompositeUsername, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return proc
                    Else
                        ' Reads row 0, so a successful user lookup is expected to return at least
                        ' one row; the role id from that same row feeds the next lookup.
                        webCompositeUsername = cacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        cacheItem = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cacheItem.Data.Rows(0).Field(Of Int32)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                        If Not cacheItem.Success Then
                            proc.Finalise(webCompositeUsername, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return proc
                        End If
                        If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(cacheItem.Data) Then
                            proc.Finalise(webCompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return proc
                        End If
                    End If
                End If

                ' Shown only after the security checks pass. The outer Finally still hides it on
                ' every exit, including the early returns above.
                APSV.ShowDALHourGlass?.Invoke()

                Using connection As Framework.Connection = New Connection()
                    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand

                    ' Taken before the connection opens, so the timing passed to Finalise includes
                    ' connecting.
                    Dim ticksStart As Long = DateTime.Now.Ticks

                    _infoMessage = New System.Text.StringBuilder
                    Try

                        ' A failed open becomes a plain Exception, so the second Catch reports it
                        ' as a non-SQL error.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        cmd.Connection = connection.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_DispatchLayerStockLocationID)
                        cmd.CommandText = proc.ProcName
                        cmd.Parameters.AddRange(parameters.ToArray())

                        ' Attached before execution so that messages raised during the procedure
                        ' reach _infoMessage.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        cmd.ExecuteNonQuery()

                        ' A DBNull output maps to Nothing; any other value is cast to Integer?.
                        If cmd.Parameters("@StockLocationStatusID").Value Is DBNull.Value Then
                            proc.ReturnValue = Nothing
                        Else
                            proc.ReturnValue = DirectCast(cmd.Parameters("@StockLocationStatusID").Value, Integer?)
                        End If

                        If Not APSV.IsWeb Then
                            ' The cache expiry record 20642 is saved only outside the web.
                            APSV.DataLayer.DBWebCacheExpiry.Save(20642)
                        End If

                        proc.Finalise(webCompositeUsername, ticksStart, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ' SqlException goes in the fifth argument of Finalise and other exceptions
                        ' go in the fourth, so the result can tell them apart.
                        proc.Finalise(webCompositeUsername, ticksStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        proc.Finalise(webCompositeUsername, ticksStart, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike. If the open failed, cmd.Connection is
                        ' still Nothing and no handler needs removing.
                        proc.Information = _infoMessage
                        If Not cmd.Connection Is Nothing Then
                            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If
                        CacheExpiry.ExpireProcessRelatedCache()
                        If Not connection Is Nothing Then connection.CloseConn()

                    End Try
                End Using
                ' Reached only after the Using block has disposed the connection; failures are
                ' returned inside proc rather than thrown.
                Return proc
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is appended on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
