' Runs the stored procedure usp_ProcessDestructionCertificate_Sign with up to seven optional
' filters and returns a ProcResult describing the run. Execute builds the parameter list and
' result object, shows the hourglass, opens a connection with the credentials given to the
' constructor and executes the procedure as a non-query. Server info messages are collected while
' it runs. Errors raised inside the connection block are recorded on the result through Finalise
' rather than rethrown. Cleanup then attaches the messages, detaches the handler, expires
' process-related cache, closes the connection and finally hides the hourglass.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_Sign
Public Class API

    ''' <summary>
    ''' Supplied once at construction and used for every connection Execute opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe collection; in this class it is only read, by CacheExists.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DestructionCertificate_Sign"

    ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the id, so no match or duplicate ids both give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' All seven parameters are added on every call whether or not a value was given, so the
    ''' procedure always receives the full set.
    ''' </summary>
    Public Function Execute(Optional AssetTypeID As Int32? = Nothing, Optional ConsignmentClientID As Int32? = Nothing, Optional DBSearchText As String = Nothing, Optional DestroyedDateFrom As Date? = Nothing, Optional DestroyedDateTo As Date? = Nothing, Optional DestructionCertificateID As Int32? = Nothing, Optional SalesOrderNo As Int32? = Nothing) As ProcResult

        Dim procParams As New List(Of SqlParameter)
        Dim procResult As ProcResult
        Dim errorMessage As String = Nothing

        ' Stamped before any work, so a call that later fails still counts as activity.
        APSV.LastActivityDateTime = DateTime.Now

        Try

            procParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            procParams.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            procParams.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            procParams.Add(ParameterHelper.CreateParameter("DestroyedDateFrom", SqlDbType.[Date], ParameterDirection.Input, DestroyedDateFrom))
            procParams.Add(ParameterHelper.CreateParameter("DestroyedDateTo", SqlDbType.[Date], ParameterDirection.Input, DestroyedDateTo))
            procParams.Add(ParameterHelper.CreateParameter("DestructionCertificateID", SqlDbType.Int, ParameterDirection.Input, DestructionCertificateID))
            procParams.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))

            procResult = New ProcResult With {
                .ProcName = "usp_ProcessDestructionCertificate_Sign",
                .RootName = "DestructionCertificate_Sign",
                .Parameters = procParams,
                .ProcType = Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim con As New Connection
            Dim cmd As New SqlCommand

            ' Passed to every Finalise call, so success and both failure paths report elapsed time
            ' from the same start.
            Dim procStart As Long = DateTime.Now.Ticks

            ' A new builder for each run, so server messages from earlier or parallel calls
            ' are not carried over.
            Dim infoMessage As New StringBuilder
            Dim infoHandler As SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)
            Try

                ' A failed open becomes an exception carrying the connection's error text, so the
                ' general Catch finalises it like any other failure.
                If con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(con.ConnectionError)
                Else
                    cmd.Connection = con.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure rather than using the command
                    ' default.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDestructionCertificate_Sign)

                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(procParams.ToArray)

                    ' Attached only after the connection exists and removed in the Finally, so
                    ' messages are captured just for this execution.
                    AddHandler cmd.Connection.InfoMessage, infoHandler
                    cmd.ExecuteNonQuery()

                    ' Only non-web callers save the expiry record.
                    If APSV.IsWeb = False Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(19245)
                    End If

                    procResult.Finalise(errorMessage:=errorMessage, startTimer:=procStart)
                End If

            Catch ex As SqlException
                ' Neither Catch rethrows, so callers must inspect the returned ProcResult to
                ' detect failure.
                procResult.Finalise(errorMessage:=errorMessage, startTimer:=procStart, sqlException:=ex)
            Catch ex As Exception
                procResult.Finalise(errorMessage:=errorMessage, startTimer:=procStart, exception:=ex)
            Finally
                ' Runs on every path, so failed runs still carry any messages the server sent
                ' before the error.
                procResult.Information = infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, infoHandler
                ' Cache is expired whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If con IsNot Nothing Then con.CloseConn()
                con.Dispose()
            End Try

        Finally
            ' The outer Finally hides the hourglass even if building parameters or the result
            ' object throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return procResult

    End Function

End Class
End Namespace
