' Runs usp_ProcessSalesOrder_Delivery for a sales order and reports the outcome as a ProcResult.
' Execute builds the five parameters, runs the procedure and reads SalesOrderID back from its
' InputOutput parameter. Server info messages are gathered through Proc_InfoMessage into a
' StringBuilder that is attached to the result. Whether the call succeeds or fails, the handler is
' detached, process-related cache is expired and the connection is closed.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

' ReSharper disable once CheckNamespace
Namespace Silos.SalesOrder_Delivery
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Reset at the start of each Execute and filled by Proc_InfoMessage while the command runs; it
    ''' is a field because the event handler has no other way to reach it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrder_Delivery"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Exceptions are not thrown to the caller: SQL and other errors go to Finalise, and the
    ''' ProcResult is returned either way.
    ''' </summary>
    Public Function Execute(Optional SalesOrderID? As Integer = Nothing, Optional UnloadedWeight? As Decimal = Nothing, Optional WeighbridgeTicketNo? As Integer = Nothing, _
                            Optional DeliveryPalletCount? As Integer = Nothing, Optional Undo As Boolean = False) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim errorInProc As String = Nothing
        Dim oProcResult As ProcResult

        APSV.LastActivityDateTime = Date.Now
        Try
        ' InputOutput lets the procedure send a SalesOrderID back, which is read after execution.
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
        parameters.Add(ParameterHelper.CreateParameter("UnloadedWeight", SqlDbType.Decimal, ParameterDirection.Input, UnloadedWeight))
        parameters.Add(ParameterHelper.CreateParameter("WeighbridgeTicketNo", SqlDbType.Int, ParameterDirection.Input, WeighbridgeTicketNo))
        parameters.Add(ParameterHelper.CreateParameter("DeliveryPalletCount", SqlDbType.Int, ParameterDirection.Input, DeliveryPalletCount))
        parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

        oProcResult = New ProcResult With {
                                          .ProcName = "usp_ProcessSalesOrder_Delivery",
                                          .RootName = "SalesOrder_Delivery",
                                          .Parameters = parameters,
                                          .ProcType = Constants.Enums.ProcType.PROCESS
                                          }

            ' Shown inside the outer Try, so the Hide call in its Finally always follows.
            APSV.ShowDALHourGlass?.Invoke
        Dim oConn As New Connection
        Dim command As New SqlCommand
        Dim procStartTime As Long = Date.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try
            If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                  _appDbCredentials.Password) Then
                Throw New Exception(oConn.ConnectionError)
            End If

            command.Connection = oConn.Conn
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_Delivery)
            command.CommandText = oProcResult.ProcName
            command.Parameters.AddRange(parameters.ToArray())
            ' Subscribed before execution so that messages raised while the procedure runs reach
            ' _infoMessage.
            AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
            command.ExecuteNonQuery()

                ' A null output arrives as DBNull, which becomes Nothing instead of being cast.
                If command.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                    oProcResult.ReturnValue = Nothing
                Else
                    oProcResult.ReturnValue = CType(command.Parameters("@SalesOrderID").Value, Integer?)
                End If

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16301)

            oProcResult.Finalise(errorInProc, procStartTime)
        Catch ex As SqlException
            oProcResult.Finalise(errorInProc, procStartTime, sqlException:=ex)

        Catch ex As Exception
            oProcResult.Finalise(errorInProc, procStartTime, exception:=ex)

        Finally
            ' Set in Finally, so messages collected before a failure still reach the caller.
            oProcResult.Information = _infoMessage
            ' Guarded because Connection is assigned only after OpenConn succeeds; detaching stops
            ' later use of the connection from appending to this call's messages.
            If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs on failure as well as success, so related cache is expired even when the
                ' procedure raised an error.
                Call CacheExpiry.ExpireProcessRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()

            oConn.Dispose()
        End Try

            Return oProcResult
        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Adds each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
