' Runs the stored procedure that adds a dispatch pallet to a stock location, and wraps it in a
' ProcResult. Execute first checks that a web caller has an identity and the right role
' permission. It then shows the hourglass, runs the procedure, and reads back the output location
' ID. Server info messages are collected through the shared _infoMessage buffer. Cache expiry and
' connection cleanup run however the call ends.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers
Imports System.Text

Namespace Silos.StockLocation_AddDispatchPallet

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each run and filled by Proc_InfoMessage, so it holds only the
    ''' latest call's server messages.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_AddDispatchPallet"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID, so both a missing ID and a
            ' duplicated ID give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' WebUID is used only for the permission checks and is never sent to the procedure.
    ''' </summary>
    Public Function [Execute](Optional DispatchOrderID As Integer? = Nothing, Optional LayerCount As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ParentStockLocationName As String = Nothing, Optional StockLocationID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim currentUser As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            params.Add(CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
            params.Add(CreateParameter("LayerCount", SqlDbType.Int, ParameterDirection.Input, LayerCount))
            params.Add(CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            params.Add(CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
            ' This is the only two-way parameter; whatever the procedure leaves in it becomes the
            ' result's ReturnValue.
            params.Add(CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, StockLocationID))

            Dim result As New ProcResult() With {.ProcName = "usp_ProcessStockLocation_AddDispatchPallet",
                                                    .RootName = "StockLocation_AddDispatchPallet",
                                                    .Parameters = params,
                                                    .ProcType = Enums.ProcType.PROCESS}

            ' In web mode a call with no user ID gets a finalised result and returns without
            ' touching the database.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then

                Dim cacheResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheResult.Success Then
                    result.Finalise(currentUser, Nothing, cacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' Rows(0) is read once the lookup succeeds, so that success must bring back at
                ' least one user row.
                currentUser = cacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                ' The role ID from the same user row is checked against fixed ID 523; an empty
                ' result means the role lacks permission.
                cacheResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cacheResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not cacheResult.Success Then
                    result.Finalise(currentUser, Nothing, cacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If GeneralHelpers.IsEmpty(cacheResult.Data) Then
                    result.Finalise(currentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If

            End If

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlCommand

            ' These start ticks are passed to every later Finalise call; the earlier exits pass
            ' Nothing instead.
            Dim sqlStart As Long = Date.Now.Ticks

            _infoMessage = New StringBuilder
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_AddDispatchPallet)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' The handler is added only after the connection is open and is removed in the
                ' Finally block.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' A DBNull output becomes Nothing instead of failing the cast to Integer?.
                If cmd.Parameters("@StockLocationID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = DirectCast(cmd.Parameters("@StockLocationID").Value, Integer?)
                End If

                ' Cache expiry 20621 is saved only outside web mode, and only after the procedure
                ' succeeds.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(20621)
                End If

                result.Finalise(currentUser, sqlStart, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException

                result.Finalise(currentUser, sqlStart, Nothing, Nothing, ex, False)

            Catch ex As Exception

                result.Finalise(currentUser, sqlStart, Nothing, ex, Nothing, False)

            Finally

                ' Info messages are attached even when the run fails, so server output stays
                ' visible next to the error.
                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Related cache is expired on every path through the inner block, including
                ' failures.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return result

        Finally

            ' Hide is called on every exit, including the early permission returns that happen
            ' before the hourglass was shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        ' Each server message goes on its own line.
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
