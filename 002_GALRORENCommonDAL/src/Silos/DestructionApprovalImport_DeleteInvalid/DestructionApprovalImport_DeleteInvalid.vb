' Runs the DeleteInvalid processing procedure for destruction approval imports, optionally for one
' consignment client, and reports the outcome through a ProcResult rather than by throwing.
' API.Execute opens a connection from the stored credentials and runs the command.
' Proc_InfoMessage collects any informational messages the procedure raises into _infoMessage. The
' Finally block then moves those messages onto the result, unhooks the handler, has CacheExpiry
' clear the import count and import list caches, and closes the connection. The hourglass
' delegates bracket it all.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DestructionApprovalImport_DeleteInvalid

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared between Execute and Proc_InfoMessage; Execute replaces it before each run.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

#Region " Cache "

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DestructionApprovalImport_DeleteInvalid"
        ''' <summary>
        ''' Default property: instance(id) is True only for a single match, and zero or several
        ''' matches give False.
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
        ''' SQL exceptions and other exceptions from the connection and procedure end up in the
        ''' result. The caller only sees an exception if parameter creation fails.
        ''' </summary>
        Public Function Execute(Optional ConsignmentClientID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)

            Dim ErrorMessage As String = Nothing
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessDestructionApprovalImport_DeleteInvalid",
                    .RootName = "DestructionApprovalImport_DeleteInvalid",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS}

                ' Show the hour glass.
                Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Swap right on up to the database.
                Dim dbConn As New Framework.Connection()
                Dim cmd As New SqlClient.SqlCommand

                ' Ticks are read before connecting, so the timing passed to Finalise includes the
                ' open.
                Dim startTicks As Long = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder
                Try

                    ' Open connection.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' The connection's error text becomes the message, and the general catch
                        ' records it like any other failure.
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    cmd.Connection = dbConn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDestructionApprovalImport_DeleteInvalid)
                    cmd.CommandText = result.ProcName

                    ' Add the parameters.
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Hook up the events...
                    ' The handler sits on the connection, so it must be attached before the call
                    ' to catch messages raised while the procedure runs.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Now run the query.
                    cmd.ExecuteNonQuery()

                    ' The procedure returns nothing to read back, so the success path only
                    ' finalises; any detail arrives as info messages.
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
                    ' Closing comes last, after the messages are copied and the caches cleared.
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                End Try

                Return result

            Finally
                ' Hide the hour glass.
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ' define an InfoMessage event handler 
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Runs on the connection's InfoMessage event and appends one line per message.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears these three cache lists on every Execute, including runs that failed.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionApproval_InvalidImport.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionApproval_ValidImport.CacheItemList)
        End Sub

    End Class

End Namespace
