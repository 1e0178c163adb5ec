' Runs the usp_ProcessSalesOrderTransferLineImport_Delete stored procedure for an optional sales
' order id and collects the informational messages SQL Server sends while it runs. Execute builds
' the parameter, opens a Connection, attaches Proc_InfoMessage to the connection's InfoMessage
' event and executes. In finally it copies the gathered text into ProcResult.Information, detaches
' the handler and calls CacheExpiry.ExpireProcessRelatedCache. _infoMessage is the state shared by
' Execute and the handler. CacheExpiry clears the cache lists of related silos reached through
' APSV.DataLayer.
Imports System.Data
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Text

Namespace Silos.SalesOrderTransferLineImport_Delete
    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Replaced at the start of each Execute, so each returned ProcResult.Information keeps
        ''' only its own call's messages; the handler appends to whichever builder is current.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

        Friend Property CacheName As String = "SalesOrderTransferLineImport_Delete"

        Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors and Destructors"

        Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub


#End Region

#Region "Main Procedure"

        ''' <summary>
        ''' Leaving SalesOrderID out still adds the parameter, passing Nothing to CreateParameter. A
        ''' ProcResult is returned whether the call succeeds or fails.
        ''' </summary>
        Public Function Execute(Optional ByVal SalesOrderID As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult

            'set the last activity date
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = System.DateTime.Now

            Try

                'define the parameters
                Dim Parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                Dim ErrorMessage As String = Nothing

                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))


                'call resulting proc
                Dim ProcResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessSalesOrderTransferLineImport_Delete",
                                                                                .RootName = "SalesOrderTransferLineImport_Delete",
                                                                                .Parameters = Parameters,
                                                                                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}


                If Not GALROREN.Common.Helpers.APSV.ShowDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()

                Dim Conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim Cmd As New SqlCommand
                Dim Timer As Long = System.DateTime.Now.Ticks

                ' Must be created before the handler is attached below, because Proc_InfoMessage
                ' appends to it.
                _infoMessage = New StringBuilder
                'open a connection to the db
                Try
                    If Not Conn.OpenConn(_appDbCredentials.Server, _
                                      _appDbCredentials.Database, _
                                      _appDbCredentials.UserName, _
                                      _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If
                    Cmd.Connection = Conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLineImport_Delete)
                    Cmd.CommandText = ProcResult.ProcName
                    Cmd.Parameters.AddRange(Parameters.ToArray)

                    ' Attached only after OpenConn succeeds. Messages raised during execution,
                    ' such as PRINT output, are appended to _infoMessage.
                    AddHandler Cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    Cmd.ExecuteNonQuery()


                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' Records this fixed expiry code for non-web callers only, and only after
                        ' the procedure ran without error.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18744)
                    End If

                    ProcResult.Finalise(ErrorMessage, Timer)

                Catch ex As SqlException

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, Nothing, ex)

                Catch ex As Exception

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, ex, Nothing)

                Finally

                    ' Set in finally, so messages gathered before a failure still reach the
                    ' caller.
                    ProcResult.Information = _infoMessage

                    'RemoveHandler added above when opening the Conn
                    If Not Cmd.Connection Is Nothing Then
                        ' Cmd.Connection is set only after OpenConn succeeds. When opening fails
                        ' it stays Nothing, and no handler was attached, so there is nothing to
                        ' detach.
                        RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Related caches are expired whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not Conn Is Nothing Then
                        Conn.CloseConn()
                    End If

                    Conn.Dispose()

                End Try

                'return the results
                Return ProcResult

            Finally
                If Not GALROREN.Common.Helpers.APSV.HideDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()

            End Try

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Handler for the connection's InfoMessage event; each message goes on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

#End Region
    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the CacheItemList of eight silos reached through APSV.DataLayer: six sales order
        ''' lists plus the valid and invalid transfer line import lists.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache() 'cache items touched by this proc

            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()

            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
