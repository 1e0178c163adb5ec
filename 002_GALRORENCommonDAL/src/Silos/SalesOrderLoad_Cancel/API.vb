' Runs the usp_ProcessSalesOrderLoad_Cancel stored procedure for one sales order load and wraps
' the outcome in a ProcResult. Execute opens a connection with the stored credentials and attaches
' Proc_InfoMessage so that server info messages collect in a shared StringBuilder. After running
' the command it copies those messages into the result, detaches the handler, expires related
' caches and closes the connection. Errors are recorded through Finalise and not rethrown, and the
' hourglass shown at the start is hidden in an outer Finally.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLoad_Cancel
Public Class API

#Region " Properties "

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLoad_Cancel"

    ''' <summary>Gets whether the cache item exists for the spcified id.</summary>
    ''' <param name="id">The id key to check against.</param>
    ''' <returns>A value indicating whether the cache item exists.</returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one item has this id, so both no match and duplicate
            ' matches give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Methods "

    Public Function Execute(Optional SalesOrderLoadID As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
        Dim arrParameters As New List(Of SqlParameter)
        Dim strCommandText As String = Nothing
        ' The activity time is stamped before any work starts, so a failed call still counts as
        ' activity.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try
            arrParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID))
            Dim objProcResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessSalesOrderLoad_Cancel", .RootName = "SalesOrderLoad_Cancel", .Parameters = arrParameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim objConnection As New Framework.Connection
            Dim objCommand As New SqlCommand
            Dim lngLoadBegin As Long = DateTime.Now.Ticks
            ' Proc_InfoMessage writes to this field, so it must be created fresh before the
            ' handler is attached.
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open becomes an ordinary Exception and lands in the general Catch
                ' below.
                If Not objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(objConnection.ConnectionError)
                objCommand.Connection = objConnection.Conn
                objCommand.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up for this specific procedure instead of using the
                ' command default.
                objCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLoad_Cancel)
                objCommand.CommandText = objProcResult.ProcName
                objCommand.Parameters.AddRange(arrParameters.ToArray)
                AddHandler objCommand.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                objCommand.ExecuteNonQuery()
                'Save to cache expiry
                If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20481)
                objProcResult.Finalise(strCommandText, lngLoadBegin, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' A SqlException goes into the fifth argument of Finalise and any other exception
                ' into the fourth, so the result keeps database errors apart from other errors.
                objProcResult.Finalise(strCommandText, lngLoadBegin, Nothing, Nothing, ex, False)
            Catch ex As Exception
                objProcResult.Finalise(strCommandText, lngLoadBegin, Nothing, ex, Nothing, False)
            Finally
                ' Server messages gathered so far are kept on the result even when the procedure
                ' failed.
                objProcResult.Information = _infoMessage
                ' The handler is detached before the connection closes, so the connection no
                ' longer refers to this instance.
                If objCommand.Connection IsNot Nothing Then RemoveHandler objCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Related caches are expired whether or not the cancel succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If objConnection IsNot Nothing Then objConnection.CloseConn()
                objConnection.Dispose()
            End Try
            Return objProcResult
        Finally
            ' This runs even if building the parameter or the result throws, so the hourglass is
            ' not left showing.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Each server message is appended on its own line, in the order the server sends it.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
