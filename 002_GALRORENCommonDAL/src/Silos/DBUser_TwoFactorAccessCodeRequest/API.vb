Imports System.Data
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace Silos.DBUser_TwoFactorAccessCodeRequest
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Collects the server's info messages for the current Execute call. It is replaced at the
        ''' start of each call and handed to the ProcResult in Finally.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Private _CacheItemList As BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheItemList() As BlockingCollection(Of Framework.CacheItem)
            Get
                Return _CacheItemList
            End Get
            Set
                _CacheItemList = Value
            End Set
        End Property

        Private _CacheName As String
        Friend Property CacheName() As String
            Get
                Return _CacheName
            End Get
            Set
                _CacheName = Value
            End Set
        End Property

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return ((From item As Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of Framework.CacheItem)
            CacheName = "DBUser_TwoFactorAccessCodeRequest"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Runs the two-factor access code procedure once with no caching. It returns a ProcResult
        ''' holding the outcome, the timing from Finalise and any server messages, and it expires
        ''' the related caches whether the call succeeds or fails.
        ''' </summary>
        Public Function Execute(Optional DBUserID? As Integer = Nothing) As ProcResult
            Dim listParameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim ErrMessage As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                listParameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input,
                                                                   DBUserID))
                'Results of query

                Dim prsReturn As ProcResult = New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest", .RootName = "DBUser_TwoFactorAccessCodeRequest",
                                                                     .Parameters = listParameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As Framework.Connection = New Framework.Connection
                Dim cmdSelect As SqlCommand = New SqlCommand
                Dim starttick As Long = System.DateTime.Now.Ticks

                ' A new buffer for each call, so messages from an earlier call do not carry over.
                _infoMessage = New Text.StringBuilder
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    'Populate cmd
                    cmdSelect.Connection = conn.Conn
                    cmdSelect.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the DataLayer settings for this procedure.
                    cmdSelect.CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest)
                    cmdSelect.CommandText = prsReturn.ProcName
                    cmdSelect.Parameters.AddRange(listParameters.ToArray)

                    ' The handler is attached to the connection so that messages the procedure
                    ' prints are captured. It is removed in Finally so it does not stay attached
                    ' to the connection.
                    AddHandler cmdSelect.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' No result set is read. Success depends only on whether this call throws.
                    cmdSelect.ExecuteNonQuery()

                    ' Skipped when APSV.IsWeb is true. Because an exception jumps past this line,
                    ' it runs only after the procedure has succeeded.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21739)

                    prsReturn.Finalise(ErrMessage, starttick)

                Catch ex As SqlException
                    prsReturn.Finalise(ErrMessage, starttick, sqlException:=ex)
                Catch ex As Exception
                    prsReturn.Finalise(ErrMessage, starttick, exception:=ex)
                Finally
                    ' Set on every path, so a failed call still returns any messages received
                    ' before the error.
                    prsReturn.Information = _infoMessage
                    ' Connection is still Nothing if the connection failed to open, because the
                    ' exception is thrown before it is assigned. RemoveHandler would then fail on
                    ' it.
                    If cmdSelect.Connection IsNot Nothing Then
                        RemoveHandler cmdSelect.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' The dependent caches are cleared even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try


                Return prsReturn
            Finally
                ' The hourglass shown above is hidden on every return, and also when an exception
                ' escapes.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Appends each info message on its own line in the buffer for the current call.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
