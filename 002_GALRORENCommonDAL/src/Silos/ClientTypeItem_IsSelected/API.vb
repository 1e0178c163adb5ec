' Runs the usp_ProcessClientTypeItem_IsSelected stored procedure with a client ID, a client type
' ID and a selection flag, and reports the outcome in a ProcResult instead of throwing. Execute
' builds the parameters, shows the hourglass, opens a connection with the stored credentials and
' runs the procedure. It collects SQL Server info messages through Proc_InfoMessage into
' _infoMessage, which is replaced at the start of each call. On success or failure it detaches the
' handler, expires process-related cache and closes the connection, and the outer block always
' hides the hourglass.
Option Strict Off

Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientTypeItem_IsSelected

    Public Class API


        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder


        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ClientTypeItem_IsSelected"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so no match and duplicate
                ' matches both give False.
                Return (From i As Framework.CacheItem In CacheItemList Where i.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' For a Boolean, Nothing means False, so omitting IsSelected sends a bit of 0 rather than
        ''' a null.
        ''' </summary>
        Public Function Execute(Optional ClientID As Integer? = Nothing, Optional ClientTypeID As Integer? = Nothing, Optional IsSelected As Boolean = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim usingID As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))



                Dim result As New ProcResult

                result.ProcName = "usp_ProcessClientTypeItem_IsSelected"
                result.RootName = "ClientTypeItem_IsSelected"
                result.Parameters = parameters
                result.ProcType = Constants.Enums.ProcType.PROCESS


                APSV.ShowDALHourGlass?.Invoke()

                Dim connection As New Connection
                Dim sqlCommand As New SqlCommand
                ' The start time in ticks is passed to every Finalise call, so each outcome is
                ' timed from this point.
                Dim startTickCount = Date.Now.Ticks

                _infoMessage = New StringBuilder()
                Try

                    ' A failed open is turned into an exception so that the general Catch records
                    ' it through Finalise rather than letting it escape.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    sqlCommand.Connection = connection.Conn
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    sqlCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientTypeItem_IsSelected)
                    sqlCommand.CommandText = result.ProcName
                    sqlCommand.Parameters.AddRange(parameters.ToArray())

                    ' The handler is attached before the procedure runs so that messages raised
                    ' during execution reach _infoMessage.
                    AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCommand.ExecuteNonQuery()

                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21849)


                    result.Finalise(usingID, startTickCount)


                Catch ex As SqlException
                    ' SqlException must be caught before Exception, because it derives from
                    ' Exception and would otherwise be taken by the general handler and passed in
                    ' the other argument position.
                    result.Finalise(usingID, startTickCount, , , ex)
                Catch ex As Exception
                    result.Finalise(usingID, startTickCount, , ex)
                Finally
                    ' Runs on every path, so messages gathered before a failure are still
                    ' returned.
                    result.Information = _infoMessage
                    ' The connection is still Nothing if opening failed before it was assigned, so
                    ' the guard avoids removing a handler from nothing.
                    If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Cache expiry runs whether the procedure succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()

                End Try
                Return result
            Finally
                ' The outer Finally hides the hourglass even if an exception escapes from building
                ' the parameters.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each message goes on its own line.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
