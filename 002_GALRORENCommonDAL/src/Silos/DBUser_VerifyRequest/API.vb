' Runs one stored procedure that processes a verify request for a database user and reports the
' outcome as a ProcResult instead of throwing. Execute builds the parameter list and the result
' descriptor, opens a connection with the credentials given to the constructor, and executes the
' procedure without reading rows. Server informational messages reach Proc_InfoMessage, which
' appends them to a builder reset on each call and copied into the result. The cleanup steps and
' the hiding of the hourglass run whether the call succeeds or fails.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.DBUser_VerifyRequest
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_VerifyRequest"

        ''' <summary>
        ''' Is True only when exactly one cached item has this id, so both zero matches and
        ''' duplicate matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()
            Me._appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ProcResult
            Dim sParams As New List(Of SqlParameter)
            Dim ErrorMessage As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try
                sParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                Dim oProcResult = New ProcResult With {
                    .ProcName = "usp_Permissions_ProcessDBUser_VerifyRequest",
                    .RootName = "DBUser_VerifyRequest",
                    .Parameters = sParams,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn = New Connection
                Dim cmd = New SqlCommand
                Dim StartTicks = DateTime.Now.Ticks
                ' A new builder on each call keeps messages from an earlier call out of this
                ' result, and Proc_InfoMessage depends on it not being Nothing.
                _infoMessage = New StringBuilder
                Try
                    ' A failed open throws here, and the general Exception handler below records
                    ' that error on the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_VerifyRequest)
                    cmd.CommandText = oProcResult.ProcName
                    cmd.Parameters.AddRange(sParams.ToArray())
                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs are captured; it is detached in Finally.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21276)
                    End If

                    oProcResult.Finalise(ErrorMessage, StartTicks)

                Catch ex2 As SqlException
                    oProcResult.Finalise(ErrorMessage, StartTicks, Nothing, Nothing, ex2)

                Catch ex1 As Exception
                    oProcResult.Finalise(ErrorMessage, StartTicks, Nothing, ex1)

                Finally
                    ' Set on every path, so failed calls still carry any server messages.
                    oProcResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                Return oProcResult

            Finally
                ' Runs even when building the parameter fails before the inner Try; that exception
                ' still propagates to the caller.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

End Namespace
