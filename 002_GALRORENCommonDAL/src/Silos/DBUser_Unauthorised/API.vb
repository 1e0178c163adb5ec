' Runs the stored procedure usp_Permissions_ProcessDBUser_Unauthorised for an optional DB user ID
' and returns the outcome as a ProcResult. Execute builds one input-output parameter and opens a
' connection with the credentials given to the constructor. It runs the procedure and reads the
' parameter back as the return value. Server info messages raised during the call are collected
' through Proc_InfoMessage and attached to the result. Cache expiry and connection cleanup sit in
' a Finally block, so they run whether the call succeeds or throws.
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_Unauthorised

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Recreated at the start of each Execute call and copied into the result in Finally.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_Unauthorised"

        'CacheExists is an indexer ie API().CacheExists(id)
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID, so no match or a duplicated ID both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DBUserID As Integer? = Nothing) As ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim msg As String = Nothing
            'reset last activity date time at start of sproc call
            APSV.LastActivityDateTime = Date.Now

            Try
                ' InputOutput lets the procedure write a value back into the same parameter, which
                ' is read after execution.
                sqlParams.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))

                Dim pr As New ProcResult With {
                    .ProcName = "usp_Permissions_ProcessDBUser_Unauthorised",
                    .RootName = "DBUser_Unauthorised",
                    .Parameters = sqlParams,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim sqlConn As New Connection
                Dim sqlCmd As New SqlCommand
                Dim sw As Long = Date.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    ' A failed open becomes an exception, so the general Catch records it in the
                    ' ProcResult rather than letting it escape.
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConn.ConnectionError)
                    End If
                    sqlCmd.Connection = sqlConn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUser_Unauthorised)
                    sqlCmd.CommandText = pr.ProcName
                    sqlCmd.Parameters.AddRange(sqlParams.ToArray)
                    ' Attached before ExecuteNonQuery so messages printed by the procedure are
                    ' captured; it is detached again in Finally.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCmd.ExecuteNonQuery()

                    ' A DBNull output maps to Nothing, and any other value becomes a nullable
                    ' Integer.
                    If sqlCmd.Parameters("@DBUserID").Value Is DBNull.Value Then pr.ReturnValue = Nothing Else pr.ReturnValue = CType(sqlCmd.Parameters("@DBUserID").Value, Integer?)
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21272)

                    ' Finalise runs on every path, with SQL errors and other exceptions passed in
                    ' different argument positions.
                    pr.Finalise(msg, sw, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    pr.Finalise(msg, sw, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    pr.Finalise(msg, sw, Nothing, ex, Nothing, False)
                Finally
                    pr.Information = _infoMessage
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not sqlConn Is Nothing Then
                        sqlConn.CloseConn()
                    End If
                    sqlConn.Dispose()
                    sqlCmd.Dispose()
                End Try
                Return pr
            Finally
                ' The outer Finally hides the hourglass shown earlier, even when building the
                ' parameter or result fails.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
