' Runs stored procedure usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent for an optional
' SalesOrderLineID and reports the outcome as a ProcResult rather than throwing. Execute opens a
' connection and attaches Proc_InfoMessage, so server info messages collect in the _infoMessage
' builder. It then runs the procedure and copies the collected text into the result's Information.
' Whatever the outcome, it detaches the handler, calls CacheExpiry.ExpireProcessRelatedCache and
' closes the connection.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLine_RepatAllOwnerEmailSent

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Recreated at the start of each Execute call and appended to by Proc_InfoMessage while the
    ''' procedure runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_RepatAllOwnerEmailSent"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function Execute(Optional ByVal SalesOrderLineID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of SqlClient.SqlParameter)

        Dim infoMessage As String = Nothing

        LastActivityDateTime = DateTime.Now

        Try

            params.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            Dim result As New ProcResult With {
            .ProcName = "usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent",
            .RootName = "SalesOrderLine_RepatAllOwnerEmailSent",
            .Parameters = params,
            .ProcType = Enums.ProcType.PROCESS}

            ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim dbCmd As New SqlClient.SqlCommand

            Dim startTicks As Long = DateTime.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try

                ' A failed open becomes an exception, so the general handler records the
                ' connection error on the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                dbCmd.Connection = conn.Conn
                dbCmd.CommandType = CommandType.StoredProcedure
                dbCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent)
                dbCmd.CommandText = result.ProcName
                dbCmd.Parameters.AddRange(params.ToArray)
                ' Attached before execution so that messages raised by the procedure are captured;
                ' it is removed again in Finally.
                AddHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                dbCmd.ExecuteNonQuery()
                If Not APSV.IsWeb Then
                    ' Runs only outside web mode, and only after ExecuteNonQuery returned without
                    ' an exception.
                    APSV.DataLayer.DBWebCacheExpiry.Save(20369)
                End If

                result.Finalise(infoMessage, startTicks, , , , False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(infoMessage, startTicks, , , sqlEx)
            Catch ex As Exception
                result.Finalise(infoMessage, startTicks, , ex)
            Finally
                ' Set in Finally, so messages received before a failure are kept on the result as
                ' well.
                result.Information = _infoMessage
                ' Connection is assigned only after OpenConn succeeds, so this guard skips removal
                ' when the open failed.
                If dbCmd.Connection IsNot Nothing Then RemoveHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Sits in Finally, so it runs after success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        ' Appends each server message as a separate line.
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
