' Runs the usp_ProcessStockLocation_DispatchPalletParentStockLocationID stored procedure with a
' parent location name and a location ID, and returns a ProcResult that records the outcome,
' timing and server info messages. When a web user ID is given, Execute first checks that the user
' can be loaded and has role security. It then opens a connection, runs the procedure and gathers
' InfoMessage text into a StringBuilder field through Proc_InfoMessage. After each run that
' reaches the database, it expires process-related cache and closes the connection; the hourglass
' callbacks bracket the call.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_DispatchPalletParentStockLocationID

    Public Class API


        'CacheName of this silo
        Friend Property CacheName As String = "StockLocation_DispatchPalletParentStockLocationID"
        ''' <summary>
        ''' Gathers server messages for the current Execute; it is recreated at the start of each
        ''' run and attached to the result in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; no match and duplicates both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Executes the process stored proc for this silo.
        ''' Note that the connection is opened within a Using block to ensure it is closed and disposed of . THIS IS IMPORTANT!!
        ''' </summary>
        ''' <returns>ProcResult object containing all execution parameters, success and outputs</returns>
        Public Function Execute(Optional ParentStockLocationName As String = Nothing, Optional StockLocationID As Int32? = Nothing, Optional WebUID As Int32? = Nothing) As ProcResult

            Dim oParamList As New List(Of SqlParameter)
            Dim CurrentUser As String = Nothing

            ' Stamped before any check, so calls that return early still count as activity.
            APSV.LastActivityDateTime = Date.Now

            Try
                oParamList.Add(CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
                oParamList.Add(CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

                Dim result As New ProcResult With {.ProcName = "usp_ProcessStockLocation_DispatchPalletParentStockLocationID", .RootName = "StockLocation_DispatchPalletParentStockLocationID", .Parameters = oParamList, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' In web mode, a caller without a WebUID is stopped before any lookup or database
                ' call.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                'This is a secured silo and therefore code must be checked in Security for App and Role
                If WebUID.HasValue Then
                    'Get the composite user name for the info message
                    Dim User As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not User.Success Then
                        result.Finalise(CurrentUser, Nothing, User.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Rows(0) assumes that a successful user lookup returned at least one row; the
                    ' composite name tags this result, including later failures.
                    CurrentUser = User.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                    'Now get RoleSecurity data for this role
                    Dim RoleSecurity As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, User.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not RoleSecurity.Success Then
                        result.Finalise(CurrentUser, Nothing, RoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' An empty role security table means no permission, so the procedure never
                    ' runs.
                    If GeneralHelpers.IsEmpty(RoleSecurity.Data) Then
                        result.Finalise(CurrentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                ' Shown only after the checks pass, but the outer Finally hides it on every exit,
                ' including the early returns above.
                APSV.ShowDALHourGlass?.Invoke()

                Using _connection As New Connection
                    Dim _command As New SqlCommand
                    Dim _startticks As Long = Date.Now.Ticks
                    _infoMessage = New StringBuilder()
                    Try
                        ' OpenConn reports failure through its return value, so the failure is
                        ' raised as an exception that the general Catch below records on the
                        ' result.
                        If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(_connection.ConnectionError)
                        End If

                        _command.Connection = _connection.Conn
                        _command.CommandType = CommandType.StoredProcedure
                        _command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_DispatchPalletParentStockLocationID)
                        _command.CommandText = result.ProcName
                        _command.Parameters.AddRange(oParamList.ToArray)

                        ' PRINT output and low-severity server messages raised during the
                        ' procedure arrive through this handler.
                        AddHandler _command.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                        'Execute the proc
                        _command.ExecuteNonQuery()

                        If Not APSV.IsWeb Then
                            APSV.DataLayer.DBWebCacheExpiry.Save(20627)
                        End If

                        result.Finalise(CurrentUser, _startticks)

                    Catch ex As SqlException
                        ' SqlException must be caught before the general Exception, because a
                        ' general clause placed first would take it; Finalise receives it in its
                        ' own argument slot.
                        result.Finalise(CurrentUser, _startticks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(CurrentUser, _startticks, Nothing, ex)
                    Finally
                        ' Runs on success and on failure: messages are attached, the handler is
                        ' detached, cache is expired and the connection is closed.
                        result.Information = _infoMessage
                        If _command.Connection IsNot Nothing Then
                            RemoveHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If

                        CacheExpiry.ExpireProcessRelatedCache()

                        If _connection IsNot Nothing Then
                            _connection.CloseConn()
                        End If
                    End Try
                End Using

                Return result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each server message as its own line; this relies on _infoMessage having been
        ''' created before the handler was attached.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
