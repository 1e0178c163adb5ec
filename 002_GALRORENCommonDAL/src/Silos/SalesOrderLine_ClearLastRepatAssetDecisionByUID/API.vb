' Runs one stored procedure with no parameters on a connection opened from the credentials given
' at construction, and returns its outcome as a ProcResult. Execute shows the hourglass callback,
' runs the command, and has Proc_InfoMessage gather server messages into a buffer that is reset on
' each call. Whatever happens, it then hides the hourglass, expires process-related cache and
' closes the connection. The class also keeps a blocking collection of cache items, which
' CacheExists searches by id.
#If CODEANALYSIS Then
Imports System.Diagnostics.CodeAnalysis
#End If

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_ClearLastRepatAssetDecisionByUID
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ClearLastRepatAssetDecisionByUID"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id, so no match and two matches both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
        Dim pr As ProcResult
        ' Left empty, so the procedure is called with no parameters.
        Dim args As New List(Of SqlParameter)
        Dim ResultSet As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            pr = New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_ClearLastRepatAssetDecisionByUID",
                                      .RootName = "SalesOrderLine_ClearLastRepatAssetDecisionByUID",
                                      .Parameters = args,
                                      .ProcType = Constants.Enums.ProcType.PROCESS}



            APSV.ShowDALHourGlass?.Invoke()

            Dim dbConn As New Connection
            Dim myCmd As New SqlCommand
            Dim startTicks As Long = System.DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open becomes an ordinary Exception carrying the connection's error
                ' text, and the general Catch below records it.
                If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbConn.ConnectionError)
                myCmd.Connection = dbConn.Conn
                myCmd.CommandType = CommandType.StoredProcedure
                myCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ClearLastRepatAssetDecisionByUID)
                myCmd.CommandText = pr.ProcName
                myCmd.Parameters.AddRange(args.ToArray)
                ' Attached before execution so that messages raised while the procedure runs end
                ' up in _infoMessage.
                AddHandler myCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                myCmd.ExecuteNonQuery()
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(20400)
                pr.Finalise(ResultSet, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SQL errors are passed in a different argument slot from other exceptions, so the
                ' result can tell them apart.
                pr.Finalise(ResultSet, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                pr.Finalise(ResultSet, startTicks, Nothing, ex, Nothing, False)
            Finally
                pr.Information = _infoMessage
                If myCmd.Connection IsNot Nothing Then
                    ' Detaching here stops later use of this connection from writing into this
                    ' call's buffer.
                    RemoveHandler myCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If dbConn IsNot Nothing Then dbConn.CloseConn()
                dbConn.Dispose()
            End Try
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return pr
    End Function
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
