' Runs the usp_ProcessForeignAssetActionImport_Validate stored procedure for an optional
' consignment client and captures success or failure inside the returned ProcResult. Execute
' connects with the credentials stored by the constructor and routes server info messages through
' Proc_InfoMessage into a fresh builder. In its Finally block it copies that builder to the
' result, calls this namespace's CacheExpiry, whose method body is empty and so clears nothing,
' and closes the connection. The DAL hourglass is shown before the work and hidden in an outer
' Finally.
Imports Microsoft.Data

Namespace Silos.ForeignAssetActionImport_Validate
''' <summary>
''' application programming interface
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' Only CacheExists reads this list here, and no shown code in this class fills it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "ForeignAssetActionImport_Validate"

    ''' <summary>
    ''' Exactly one matching CacheItemID gives True. Zero matches or duplicates give False; for
    ''' example, three items with ID 7 count as 3.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal ConsignmentClientID? As Integer = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
        Dim listParams As New List(Of SqlClient.SqlParameter)
        Dim msg As String = Nothing

        ' Recorded up front, so even calls that fail update the last activity time.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            listParams.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

            Dim procResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessForeignAssetActionImport_Validate",
                                                                            .RootName = "ForeignAssetActionImport_Validate",
                                                                            .Parameters = listParams,
                                                                            .ProcType = Constants.Enums.ProcType.PROCESS}

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim oConnection As New Framework.Connection
            Dim oCommand As New SqlClient.SqlCommand
            ' Captured before OpenConn, so the start point passed to Finalise covers the
            ' connection open as well as the procedure.
            Dim startTicks As Int64 = Date.Now.Ticks
            ' A new builder per call; the handler writes into whatever this field references at
            ' the time a message arrives.
            _infoMessage = New Text.StringBuilder
            Try
                ' OpenConn reports failure by returning False. The message from ConnectionError is
                ' rethrown so the general Catch records it.
                If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConnection.ConnectionError)
                End If

                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessForeignAssetActionImport_Validate)
                oCommand.CommandText = procResult.ProcName
                oCommand.Parameters.AddRange(listParams.ToArray)

                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()

                procResult.Finalise(msg, startTicks)
            Catch sqlEx As SqlClient.SqlException
                ' Database errors travel in the fifth argument and all other exceptions in the
                ' fourth.
                procResult.Finalise(msg, startTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(msg, startTicks, , ex)
            Finally
                procResult.Information = _infoMessage
                ' Skipped when the open failed and Connection was never assigned. Otherwise the
                ' handler is detached before the connection closes.
                If oCommand.Connection IsNot Nothing Then RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                'run this regardless of success or failure to ensure 
                CacheExpiry.ExpireProcessRelatedCache()
                If oConnection IsNot Nothing Then oConnection.CloseConn()
                oConnection.Dispose()
            End Try

            Return procResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
