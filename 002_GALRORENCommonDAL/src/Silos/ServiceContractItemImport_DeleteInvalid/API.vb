' Runs one processing procedure for an optional ServiceContractID and gathers the server's
' informational messages into the result. Execute resets the message buffer, attaches
' Proc_InfoMessage to the connection's InfoMessage event, runs the procedure and detaches the
' handler in Finally. Errors are handed to Finalise instead of thrown. Seven related cache lists
' are cleared through CacheExpiry whatever the outcome.
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports System.Text

Namespace Silos.ServiceContractItemImport_DeleteInvalid
    Public Class API
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Filled by Proc_InfoMessage during Execute and replaced with a new builder at the start
        ''' of each call, so messages from earlier calls are not carried over.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ServiceContractItemImport_DeleteInvalid"

        Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item has this ID; zero or duplicate matches give
        ''' False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The result reports success or failure through Finalise and carries the server messages
        ''' in Information.
        ''' </summary>
        Public Function Execute(Optional ByVal ServiceContractID As Integer? = Nothing) As Framework.ProcResult
            Dim ParameterList As New List(Of SqlClient.SqlParameter)

            'Variable for the OnComplete message
            Dim onComplete As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime() = Date.Now()

            'Set the Stored Procedure name in the Return Object, shows in message in the event of errors
            '********************************************************************************************************
            Dim procResult As New Framework.ProcResult() With {.ProcName = "usp_ProcessServiceContractItemImport_DeleteInvalid",
                                                               .RootName = "ServiceContractItemImport_DeleteInvalid",
                                                               .Parameters = ParameterList,
                                                               .ProcType = Constants.Enums.ProcType.PROCESS}
            Try
                'Set up the parameters
                '****************************************************************************************                        
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

                'Call the procedure
                '****************************************************************************************

                'Add a connection to the database
                '----------------------------------------------------------------------------------------
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim openConnection As New Framework.Connection
                ' Created before the inner Try, so the Finally can inspect its Connection even
                ' when opening failed.
                Dim SQLCommand As New SqlClient.SqlCommand
                Dim startTimeTicks As Long = DateTime.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    If Not openConnection.OpenConn(_appDbCredentials.Server,
                                                   _appDbCredentials.Database,
                                                   _appDbCredentials.UserName,
                                                   _appDbCredentials.Password) _
                    Then
                        Throw New Exception(openConnection.ConnectionError)
                    End If

                    'Set the Stored Procedure
                    '----------------------------------------------------------------------------------------
                    SQLCommand.Connection = openConnection.Conn
                    SQLCommand.CommandType = CommandType.StoredProcedure
                    SQLCommand.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessServiceContractItemImport_DeleteInvalid)
                    SQLCommand.CommandText = procResult.ProcName
                    SQLCommand.Parameters.AddRange(ParameterList.ToArray)

                    ' InfoMessage delivers low-severity server output, such as PRINT text, while
                    ' ExecuteNonQuery runs; each message is appended to _infoMessage.
                    AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Execute the Store Procedure
                    '----------------------------------------------------------------------------------------
                    SQLCommand.ExecuteNonQuery()

                    'NOTE: No caching here, if you need caching and the CACHE classes get built in templar then just copy the CACHE call from another proc object
                    'cut and paste that code in just after .ExecuteNonQuery() call above, strip indents back to same as .ExecuteNonQuery()

                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19549)
                    End If
                    ' No exception arguments are passed, marking success.
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SqlException goes in the fifth argument and other exceptions in the fourth.
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally, so messages printed before a failure still reach the caller.
                    procResult.Information = _infoMessage

                    ' The Connection is still Nothing when OpenConn failed, because the exception
                    ' is thrown before it is assigned; this check skips RemoveHandler in that
                    ' case.
                    If SQLCommand.Connection IsNot Nothing Then
                        RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Clears seven cache lists whether the procedure succeeded or not.
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Close and dispose the database connection
                    '----------------------------------------------------------------------------------------
                    openConnection?.CloseConn()
                    openConnection.Dispose()
                End Try

                Return procResult
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Handler for the connection's InfoMessage event; appends each message on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class


End Namespace
