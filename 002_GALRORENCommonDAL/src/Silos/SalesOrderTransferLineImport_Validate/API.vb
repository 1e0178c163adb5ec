' Runs usp_ProcessSalesOrderTransferLineImport_Validate for an optional sales order id and returns
' a ProcResult carrying any informational messages the server sent during the call. Execute and
' Proc_InfoMessage share _infoMessage. Execute creates a new builder, attaches the handler once
' the connection is open, and in finally hands the builder to ProcResult.Information and detaches
' the handler. No web cache expiry code is recorded after execution. The ExpireProcessRelatedCache
' method called from finally has an empty body.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Text

Namespace Silos.SalesOrderTransferLineImport_Validate
    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Replaced at the start of each Execute, so a returned ProcResult keeps only the messages
        ''' from its own call.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

        Friend Property CacheName As String = "SalesOrderTransferLineImport_Validate"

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
        ''' A ProcResult is returned in every case. Connection, SQL and other failures are recorded
        ''' through Finalise rather than thrown.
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
                Dim ProcResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessSalesOrderTransferLineImport_Validate",
                                                                                .RootName = "SalesOrderTransferLineImport_Validate",
                                                                                .Parameters = Parameters,
                                                                                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}


                If Not GALROREN.Common.Helpers.APSV.ShowDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()

                Dim Conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim Cmd As New SqlCommand
                Dim Timer As Long = System.DateTime.Now.Ticks

                ' Created before the handler is attached, because Proc_InfoMessage appends to it.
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
                    Cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLineImport_Validate)
                    Cmd.CommandText = ProcResult.ProcName
                    Cmd.Parameters.AddRange(Parameters.ToArray)

                    ' Attached only after the connection opens, so messages from the procedure
                    ' run, such as PRINT output, reach _infoMessage.
                    AddHandler Cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    Cmd.ExecuteNonQuery()

                    ' After a successful run this goes straight to Finalise; there is no
                    ' DBWebCacheExpiry.Save call on this path.
                    ProcResult.Finalise(ErrorMessage, Timer)

                Catch ex As SqlException

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, Nothing, ex)

                Catch ex As Exception

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, ex, Nothing)

                Finally

                    ' Assigned in finally, so messages gathered before a failure are still
                    ' returned.
                    ProcResult.Information = _infoMessage

                    'RemoveHandler added above when opening the Conn
                    If Not Cmd.Connection Is Nothing Then
                        ' Cmd.Connection stays Nothing if OpenConn failed, and in that case no
                        ' handler was attached.
                        RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' ExpireProcessRelatedCache has an empty body, so this call clears no cache.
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
        ''' Appends each server message from the InfoMessage event on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

#End Region
    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empty body, so calling it changes no cache list.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache() 'cache items touched by this proc


        End Sub

    End Class

End Namespace
