' Runs the usp_ProcessForeignAssetAction_Commit stored procedure for an optional consignment
' client and reports the result through a ProcResult instead of an exception. The flow matches the
' other process silos: connect with the stored credentials, collect server info messages via
' Proc_InfoMessage, then in Finally attach the messages, expire related caches and close the
' connection. Outside the web app, a successful run also saves a web cache expiry entry. This lets
' DataLayer.DBWebCacheExpiry record that this process ran.
Imports Microsoft.Data

Namespace Silos.ForeignAssetAction_Commit
''' <summary>
''' application programming interface
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' Read by CacheExists; no shown code in this class adds items.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "ForeignAssetAction_Commit"

    ''' <summary>
    ''' Only a count of exactly one makes this True. An absent ID, or an ID stored twice (count 2),
    ''' returns False.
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

        ' Updated before the procedure runs, so failed attempts also count as activity.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            listParams.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

            Dim procResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessForeignAssetAction_Commit",
                                                                            .RootName = "ForeignAssetAction_Commit",
                                                                            .Parameters = listParams,
                                                                            .ProcType = Constants.Enums.ProcType.PROCESS}

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim oConnection As New Framework.Connection
            Dim oCommand As New SqlClient.SqlCommand
            ' Measured from before the connection opens, so Finalise receives a start point that
            ' includes connection time.
            Dim startTicks As Int64 = Date.Now.Ticks
            ' Reset per call so messages from earlier runs are not carried into this result.
            _infoMessage = New Text.StringBuilder
            Try
                ' A False return is converted into an exception so the Catch blocks below produce
                ' the failed ProcResult.
                If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConnection.ConnectionError)
                End If

                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessForeignAssetAction_Commit)
                oCommand.CommandText = procResult.ProcName
                oCommand.Parameters.AddRange(listParams.ToArray)

                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()

                ' Reached only after ExecuteNonQuery returns. If Save throws, the general Catch
                ' records a failed result even though the procedure already ran. The argument
                ' 20336 is passed to Save unchanged.
                If GALROREN.Common.Helpers.APSV.IsWeb = False Then
                    'check for dbCache expiry based on this method which may update dbCache for Web app
                    GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20336)
                End If

                procResult.Finalise(msg, startTicks)
            Catch sqlEx As SqlClient.SqlException
                ' SqlException fills the fifth Finalise argument; other exceptions, including one
                ' from Save, fill the fourth.
                procResult.Finalise(msg, startTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(msg, startTicks, , ex)
            Finally
                procResult.Information = _infoMessage
                ' Connection stays Nothing if OpenConn failed, so the guard avoids unhooking from
                ' a missing connection.
                If oCommand.Connection IsNot Nothing Then RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                'run this regardless of success or failure to ensure 
                CacheExpiry.ExpireProcessRelatedCache()
                If oConnection IsNot Nothing Then oConnection.CloseConn()
                oConnection.Dispose()
            End Try

            ' Returned after the inner Finally has attached the info messages and closed the
            ' connection.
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
