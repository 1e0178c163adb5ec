' Runs a parameterless stored procedure that clears the last foreign asset decision for sales
' order lines, then returns a ProcResult describing the outcome. Execute opens its own connection
' and collects server info messages into a per-call StringBuilder through Proc_InfoMessage. Errors
' are not rethrown; they are passed to Finalise. Process-related cache is then expired whether or
' not the procedure succeeded. CacheExists queries the cache item collection.
Imports Microsoft.VisualBasic
Imports Microsoft.Data.SqlClient
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports GALROREN.Common.DAL.Constants.Enums
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ClearLastForeignAssetDecisionByUID
    Partial Public Class API
        #Region "Member Variables, Constructors, Exceptions, Properties, Indexers"
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_ClearLastForeignAssetDecisionByUID"
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' True only when exactly one item has this ID, so a missing ID and a duplicated ID both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As Framework.CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        #End Region
        
        Public Function Execute() As Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            
            Dim cacheContext As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                ' The empty parameter list is shared by the result and the command.
                Dim result As GALROREN.Common.DAL.Framework.ProcResult = New Framework.ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_ClearLastForeignAssetDecisionByUID", .RootName = "SalesOrderLine_ClearLastForeignAssetDecisionByUID", .Parameters = parameters, .ProcType = ProcType.PROCESS}
                
                APSV.ShowDALHourGlass?.Invoke
                Dim processConnection As New Framework.Connection
                Dim processCommand As New SqlCommand
                Dim timeCheck As Long = Date.Now.Ticks

                ' The builder is created before the connection opens, so Finally always has one to
                ' hand to the result.
                _infoMessage = new StringBuilder
                Try
                    If Not processConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(processConnection.ConnectionError)
                    End If

                    processCommand.Connection = processConnection.Conn
                    processCommand.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure from the data layer rather than left
                    ' at the SqlCommand default.
                    processCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ClearLastForeignAssetDecisionByUID)
                    processCommand.CommandText = result.ProcName
                    processCommand.Parameters.AddRange(parameters.ToArray)

                    ' Routes PRINT and low-severity messages from the server into _infoMessage
                    ' during execution.
                    AddHandler processCommand.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    
                    processCommand.ExecuteNonQuery()
                    ' Only non-web callers save this cache expiry entry.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(20399)
                    End If
                    result.Finalise(cacheContext, timeCheck, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    ' SQL errors go in the fifth argument of Finalise and other exceptions in the
                    ' fourth, so callers can tell them apart.
                    result.Finalise(cacheContext, timeCheck, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(cacheContext, timeCheck, Nothing, ex, Nothing, False)
                Finally
                    ' If the connection fails to open, this is the empty builder made for this call.
                    result.Information = _infoMessage
                    ' Connection is still Nothing when OpenConn fails, because it is only assigned
                    ' after a successful open.
                    If processCommand.Connection IsNot Nothing Then
                        RemoveHandler processCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on failure too, so caches are expired even when the procedure threw.
                    CacheExpiry.ExpireProcessRelatedCache()
                    processConnection?.CloseConn()
                    processConnection.Dispose()
                End Try

                Return result
            Finally
                ' The outer Finally hides the hourglass even if result handling itself throws.
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
        
    End Class
End Namespace
