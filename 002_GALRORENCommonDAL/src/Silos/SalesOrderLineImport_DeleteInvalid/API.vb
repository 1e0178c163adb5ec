' Runs the usp_ProcessSalesOrderLineImport_DeleteInvalid stored procedure for one sales order and
' reports the outcome as a ProcResult. Execute opens a connection with the stored credentials and
' hooks Proc_InfoMessage so that server messages accumulate in _infoMessage. It then runs the
' procedure and captures any exception in the result instead of letting it escape. In every case
' the messages are copied onto the result, CacheExpiry clears the affected sales order caches, and
' the connection is closed.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLineImport_DeleteInvalid


Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Default property used as api(id). It returns True only when exactly one cached item carries
    ''' the ID, so both zero matches and duplicates yield False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "SalesOrderLineImport_DeleteInvalid"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
        Dim oParameters As New List(Of SqlParameter)
        Dim mc As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            Dim result As ProcResult = Nothing
            Dim st As Long
            oParameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            result = New ProcResult() With {
                .ProcName = "usp_ProcessSalesOrderLineImport_DeleteInvalid",
                .RootName = "SalesOrderLineImport_DeleteInvalid",
                .Parameters = oParameters,
                .ProcType = Enums.ProcType.PROCESS
            }
            APSV.ShowDALHourGlass?.Invoke()
            Dim oConnection As Connection = New Connection
            Dim oCommand As SqlCommand = New SqlCommand
            st = Date.Now.Ticks
            ' A fresh builder per call keeps messages from earlier runs out of this result's
            ' Information.
            _infoMessage = New Text.StringBuilder
            Try
                ' Turning a failed open into an exception routes the ConnectionError text through
                ' the generic Catch into the result.
                If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConnection.ConnectionError)
                End If
                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLineImport_DeleteInvalid)
                oCommand.CommandText = result.ProcName
                oCommand.Parameters.AddRange(oParameters.ToArray)
                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()
                ' Only reached when ExecuteNonQuery did not throw; the expiry entry is not saved
                ' when APSV.IsWeb is True.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(17726)
                End If
                result.Finalise(mc, st, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                ' Database errors fill the SqlException slot; any other failure, including a
                ' failed open, fills the general exception slot in the next Catch.
                result.Finalise(mc, st, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(mc, st, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                If oCommand.Connection IsNot Nothing Then
                    RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Placed in Finally so the sales order caches are cleared whether or not the
                ' procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not (oConnection Is Nothing) Then
                    oConnection.CloseConn()
                End If
                oConnection.Dispose()
            End Try
            Return result
        Finally
            ' Hides the hourglass even if the inner cleanup throws, and also on an early failure
            ' before it was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace
