' Runs the procedure that validates destruction approval imports, optionally for one consignment
' client, and returns a ProcResult instead of throwing. API.Execute opens a Framework.Connection
' with the credentials from the constructor and runs the command without reading any output.
' Proc_InfoMessage gathers the procedure's informational messages into _infoMessage. In its
' Finally, Execute copies the messages onto the result, removes the handler, calls CacheExpiry and
' closes the connection, while the global hourglass delegates are shown and hidden around the
' whole run.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DestructionApprovalImport_Validate

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Rebuilt by each Execute, and filled only while that run's handler is attached.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

#Region " Cache "

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DestructionApprovalImport_Validate"
        ''' <summary>
        ''' Looks for exactly one cached item with the id, so a duplicate id makes it return False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
            ' No Setter required.
        End Property

#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Connection and procedure failures are caught and stored in the result. Only errors while
        ''' creating the parameter reach the caller.
        ''' </summary>
        Public Function Execute(Optional ConsignmentClientID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)

            Dim ErrorMessage As String = Nothing
            ' Set before any work starts, so a failed validation still counts as activity.
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessDestructionApprovalImport_Validate",
                    .RootName = "DestructionApprovalImport_Validate",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS}

                ' Show the hour glass.
                Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Swap right on up to the database.
                Dim dbConn As New Framework.Connection()
                ' Built along with its declaration so cmd.Connection can be tested in the Finally,
                ' even when the open fails and it is never assigned.
                Dim cmd As New SqlClient.SqlCommand

                Dim startTicks As Long = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder
                Try

                    ' Open connection.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    cmd.Connection = dbConn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDestructionApprovalImport_Validate)
                    cmd.CommandText = result.ProcName

                    ' Add the parameters.
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Hook up the events...
                    ' Hooked to the connection before the run so every message raised during it is
                    ' caught.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Now run the query.
                    cmd.ExecuteNonQuery()

                    ' ErrorMessage is Nothing at every Finalise here, so success and failure
                    ' differ only in the exception argument.
                    result.Finalise(ErrorMessage, startTicks)

                Catch sqL_Err As SqlClient.SqlException
                    result.Finalise(ErrorMessage, startTicks, sqlException:=sqL_Err)
                Catch ex As Exception
                    result.Finalise(ErrorMessage, startTicks, exception:=ex)
                Finally
                    ' copy info message from proc execution
                    result.Information = _infoMessage
                    ' remove event handler
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Regardless of results - 
                    ' expire the cache instances for those
                    ' registered to be expired by this CRUD activity.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                End Try

                ' Returned inside the outer Try, so the hourglass is hidden only after the result,
                ' messages and cleanup are complete.
                Return result

            Finally
                ' Hide the hour glass.
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ' define an InfoMessage event handler 
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Appends each message on its own line, in arrival order.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
