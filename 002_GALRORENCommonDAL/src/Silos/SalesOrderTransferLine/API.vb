' Wraps two stored procedures for sales order transfer lines, one that saves a line and one that
' deletes it, behind an object built from a set of database credentials. Save and Delete follow
' the same path: stamp the last activity time, build SqlParameters, describe the call in a
' ProcResult, invoke the hourglass callback, open a Connection, run the procedure, then finalise
' the ProcResult and clean up in finally blocks. Failures inside the inner block are recorded in
' the returned ProcResult rather than thrown. Each instance also holds its own CacheItemList,
' which CacheExists searches by id.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Silos.SalesOrderTransferLine
    Public Class API

#Region "Declarations"

        ''' <summary>
        ''' Supplied once at construction and reused to open a fresh connection on every Save and
        ''' Delete call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Starts empty; being Friend, it can be filled or cleared by other code in the same
        ''' assembly.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

        Friend Property CacheName As String = "SalesOrderTransferLine"

        ''' <summary>
        ''' Default indexer, so api(id) reads it directly. It is True only when exactly one cached
        ''' item has the id, so no match and duplicate matches both give False.
        ''' </summary>
        Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors and Destructors"

        Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub


#End Region


#Region "Save Procedure"

        ''' <summary>
        ''' All three values go to the procedure as Int parameters. SalesOrderTransferLineID is
        ''' InputOutput so the procedure can write an id back, and that id becomes
        ''' ProcResult.ReturnValue. The ProcResult is returned in every case, with any failure
        ''' recorded by Finalise.
        ''' </summary>
        Public Function Save(ByVal SalesOrderTransferLineID As Integer?,
                             ByVal ServiceContractID As Integer?,
     ByVal SuggestedOwnerClientID As Integer?) As GALROREN.Common.DAL.Framework.ProcResult

            'set the last activity date
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = System.DateTime.Now

            ' The outer Try exists so that HideDALHourGlass runs even if something throws before
            ' or inside the inner block.
            Try

                'define the parameters
                Dim Parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                ' Stays Nothing throughout and is passed to each Finalise call.
                Dim ErrorMessage As String = Nothing

                ' InputOutput lets the procedure overwrite this parameter with the row's id, which
                ' is read back after execution.
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderTransferLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderTransferLineID))

                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SuggestedOwnerClientID", SqlDbType.Int, ParameterDirection.Input, SuggestedOwnerClientID))

                'call resulting proc
                Dim ProcResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveSalesOrderTransferLine",
                                                                                .RootName = "SalesOrderTransferLine",
                                                                                .Parameters = Parameters,
                                                                                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}


                ' Optional UI callback, invoked before connecting and paired with HideDALHourGlass
                ' in the outer finally.
                If Not GALROREN.Common.Helpers.APSV.ShowDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()

                Dim Conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim Cmd As SqlCommand
                ' Start time in ticks, handed to every Finalise call together with the outcome.
                Dim Timer As Long = System.DateTime.Now.Ticks

                'open a connection to the db
                Try
                    ' OpenConn reports failure by returning False. Turning that into an exception
                    ' routes it to the generic Catch, so a connection failure still yields a
                    ' finalised ProcResult.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _
                                      _appDbCredentials.Database, _
                                      _appDbCredentials.UserName, _
                                      _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    ' The timeout is looked up per procedure through GetQueryTimeout instead of
                    ' using the SqlCommand default.
                    Cmd = New SqlCommand With {.Connection = Conn.Conn,
                                            .CommandType = CommandType.StoredProcedure,
                                            .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveSalesOrderTransferLine),
                                            .CommandText = ProcResult.ProcName}

                    Cmd.Parameters.AddRange(Parameters.ToArray)

                    Cmd.ExecuteNonQuery()


                    ' The lookup uses the "@"-prefixed name, so the parameter created above must
                    ' carry that name. A DBNull output means the procedure produced no id;
                    ' throwing sends this to the generic Catch, and ReturnValue is left unset.
                    If Cmd.Parameters("@SalesOrderTransferLineID").Value Is System.DBNull.Value Then
                        Throw New Exception("No value was returned for SalesOrderTransferLineID")
                    Else
                        ProcResult.ReturnValue = CType(Cmd.Parameters("@SalesOrderTransferLineID").Value, Integer?)
                    End If


                    ' Only non-web callers record this fixed code with DBWebCacheExpiry.Save, and
                    ' only after the procedure ran without error.
                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18726)
                    End If

                    ' Success path. The two catches below pass a SqlException and any other
                    ' exception in different argument positions, keeping the two kinds apart in
                    ' the result.
                    ProcResult.Finalise(ErrorMessage, Timer)

                Catch ex As SqlException

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, Nothing, ex)

                Catch ex As Exception

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, ex, Nothing)

                Finally

                    ' Runs in finally, so related caches expire whether the save succeeded or
                    ' failed, before the connection is closed and disposed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If Not Conn Is Nothing Then
                        Conn.CloseConn()
                    End If

                    Conn.Dispose()

                End Try

                'return the results
                Return ProcResult

            Finally
                If Not GALROREN.Common.Helpers.APSV.HideDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()

            End Try

        End Function

#End Region


#Region "Delete Procedure"

        ''' <summary>
        ''' Deletes one line by id through usp_DeleteSalesOrderTransferLine. The flow matches Save,
        ''' but the id is input only and nothing is read back, so ReturnValue is not set.
        ''' </summary>
        Public Function Delete(ByVal SalesOrderTransferLineID As Integer?) As GALROREN.Common.DAL.Framework.ProcResult

            'set the last activity date
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = System.DateTime.Now

            Try

                'define the parameters
                Dim Parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                Dim ErrorMessage As String = Nothing

                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderTransferLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderTransferLineID))

                'call resulting proc
                Dim ProcResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_DeleteSalesOrderTransferLine",
                                                                                .RootName = "SalesOrderTransferLine",
                                                                                .Parameters = Parameters,
                                                                                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE}


                If Not GALROREN.Common.Helpers.APSV.ShowDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()

                Dim Conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim Timer As Long = System.DateTime.Now.Ticks

                'open a connection to the db
                Try
                    If Not Conn.OpenConn(_appDbCredentials.Server, _
                                      _appDbCredentials.Database, _
                                      _appDbCredentials.UserName, _
                                      _appDbCredentials.Password) Then
                        ' As in Save, a failed open becomes an exception so it is recorded in the
                        ' ProcResult.
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    Dim Cmd As SqlCommand = New SqlCommand With {.Connection = Conn.Conn,
                                            .CommandType = CommandType.StoredProcedure,
                                            .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteSalesOrderTransferLine),
                                            .CommandText = ProcResult.ProcName}

                    Cmd.Parameters.AddRange(Parameters.ToArray)

                    Cmd.ExecuteNonQuery()


                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        ' A different fixed code from Save, recorded only for non-web callers
                        ' after a successful delete.
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18722)
                    End If

                    ProcResult.Finalise(ErrorMessage, Timer)

                Catch ex As SqlException

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, Nothing, ex)

                Catch ex As Exception

                    ProcResult.Finalise(ErrorMessage, Timer, Nothing, ex, Nothing)

                Finally

                    ' ExpireDeleteRelatedCache runs even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    If Not Conn Is Nothing Then
                        Conn.CloseConn()
                    End If

                    Conn.Dispose()

                End Try

                'return the results
                Return ProcResult

            Finally
                If Not GALROREN.Common.Helpers.APSV.HideDALHourGlass Is Nothing Then GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()

            End Try

        End Function

#End Region


    End Class
End Namespace
