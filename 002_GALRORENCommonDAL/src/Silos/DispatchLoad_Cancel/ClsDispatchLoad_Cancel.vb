' Runs the stored procedure usp_ProcessDispatchLoad_Cancel for one dispatch load and reports the
' outcome as a ProcResult instead of throwing. Execute builds the DispatchLoadID parameter and
' opens a connection with the credentials given at construction. It runs the procedure as a
' non-query while Proc_InfoMessage gathers server messages into _infoMessage. In every outcome the
' finally block attaches those messages, detaches the handler, clears related caches through
' CacheExpiry.ExpireProcessRelatedCache and closes the connection. The hourglass callbacks bracket
' the whole call. _infoMessage is replaced at the start of each call, so it holds messages from
' the most recent call on that instance.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchLoad_Cancel
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    ''' <summary>
    ''' True only when exactly one cached item has the given ID; zero matches give False, and so do
    ''' duplicates, e.g. two items with ID 7 give a Count of 2.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Concurrent collection that CacheExists scans with LINQ over its current items.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchLoad_Cancel"

    Public Sub New(appDbCredentials As AppDBCredentials)

        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' When DispatchLoadID is omitted, Nothing is passed on to CreateParameter. Errors are caught
    ''' and recorded through Finalise, so a ProcResult is returned on both success and failure.
    ''' </summary>
    Public Function [Execute](Optional DispatchLoadID As Integer? = Nothing) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing
        ' Set before any work, so the activity time is recorded even when the call fails.
        APSV.LastActivityDateTime = Date.Now


        Try

            sqlParameters.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessDispatchLoad_Cancel",
                .RootName = "DispatchLoad_Cancel",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            ' Callbacks may be unset, hence the null-conditional call. It runs inside the outer
            ' Try, so the matching HideDALHourGlass in its Finally always follows.
            APSV.ShowDALHourGlass?.Invoke()


            Dim conn As New Connection
            Dim command As New SqlCommand

            ' Captured before the connection opens, so the elapsed time given to Finalise includes
            ' connecting.
            Dim start As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try

                ' OpenConn reports failure by returning False. Throwing here routes that failure
                ' into the general Catch, so ConnectionError ends up in the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                With command
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDispatchLoad_Cancel)

                    .CommandText = result.ProcName
                    .Parameters.AddRange(sqlParameters.ToArray)

                    ' Attached before execution so informational messages the server sends while
                    ' the procedure runs are collected.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    .ExecuteNonQuery()


                    ' Success path: both exception arguments are Nothing.
                    result.Finalise(errorMessage, start, Nothing, Nothing, Nothing, False)

                End With

            Catch ex As SqlException
                ' This Catch must stay ahead of the general one, because a SqlException is also an
                ' Exception. It fills the fifth argument, while other errors fill the fourth.
                result.Finalise(errorMessage, start, Nothing, Nothing, ex, False)

            Catch ex As Exception
                result.Finalise(errorMessage, start, Nothing, ex, Nothing, False)

            Finally

                result.Information = _infoMessage

                ' Connection stays Nothing if OpenConn failed, since it is assigned only after a
                ' successful open.
                If command.Connection IsNot Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs on failure as well, so related caches are emptied even when the cancel did
                ' not complete.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return result


        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Each server message is appended on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

End Class

Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
    End Sub

End Class

End Namespace
