' Runs the stored procedure usp_ProcessPickList_Confirm for one pick list, optionally as an undo,
' and returns a ProcResult with timing, any error and the server's informational messages. Execute
' opens a connection from the stored credentials and attaches Proc_InfoMessage so that
' low-severity messages collect in _infoMessage. It then executes without reading rows. Errors in
' the database step are recorded on the result rather than thrown. Whatever the outcome,
' CacheExpiry.ExpireProcessRelatedCache then clears the cached pick list and stock movement lists
' of other silos, so their next Get goes back to the database.
Option Explicit On
Option Strict On

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickList_Confirm
''' <summary>
''' Data Access Layer (DAL) for the process [usp_ProcessPickList_Confirm]
''' </summary>
Partial Public Class API

#Region " Properties "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Execute replaces this at the start of every call and passes the same builder to
    ''' ProcResult.Information, so the messages always belong to the latest call on this instance.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickList_Confirm"

#End Region

#Region " Methods "

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
        Optional ByVal PickListID As Integer? = Nothing,
        Optional ByVal Undo As Boolean = False) As ProcResult

        ' This code is not generated, because it is determined by SQL script [dbo].[usp_ProcessPickList_Confirm]
        Dim ParamsList As New List(Of SqlParameter)
        Dim _QueryResult As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' This outer Try exists only to guarantee HideDALHourGlass; an exception from building the
        ' parameters is not caught here and reaches the caller.
        Try
            ' Create parameters
            ParamsList.Add(ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID))
            ParamsList.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

            ' Create return object
            Dim ProcResult As New ProcResult With {
                .ProcName = "usp_ProcessPickList_Confirm",
                .RootName = "PickList_Confirm",
                .Parameters = ParamsList,
                .ProcType = Enums.ProcType.PROCESS
            }

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            Dim _SQLConn As New Framework.Connection
            Dim _SqlCmd As New SqlCommand
            Dim _startTicks As Long = Date.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try
                If Not _SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(_SQLConn.ConnectionError)
                End If

                _SqlCmd.Connection = _SQLConn.Conn
                _SqlCmd.CommandType = CommandType.StoredProcedure
                _SqlCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessPickList_Confirm)
                _SqlCmd.CommandText = ProcResult.ProcName
                _SqlCmd.Parameters.AddRange(ParamsList.ToArray)
                AddHandler _SqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                _SqlCmd.ExecuteNonQuery()

                ProcResult.Finalise(_QueryResult, _startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ' SQL Server errors go in the fifth argument and any other failure, including a
                ' failed OpenConn, in the fourth, so callers tell them apart on the result instead
                ' of catching.
                ProcResult.Finalise(_QueryResult, _startTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception
                ProcResult.Finalise(_QueryResult, _startTicks, Nothing, ex, Nothing, False)

            Finally
                ProcResult.Information = _infoMessage
                ' The command's Connection is still Nothing when opening failed, hence the check.
                ' Detaching stops the connection calling back into this instance. The cache expiry
                ' below runs even when the procedure failed.
                If _SqlCmd.Connection IsNot Nothing Then RemoveHandler _SqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Expire master data
                CacheExpiry.ExpireProcessRelatedCache()

                ' Close connection
                If _SQLConn IsNot Nothing Then
                    _SQLConn.CloseConn()
                End If
                _SQLConn.Dispose()
            End Try

            Return ProcResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region


' <summary>
' Data Access Layer (DAL) for the process [usp_ProcessPickList_Confirm]
' </summary>

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id; none and duplicates both give
            ' False. As the Default property it is read as api(id).
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

End Class

End Namespace
