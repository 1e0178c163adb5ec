' Runs the stored procedure usp_Permissions_ProcessDBUser_PasswordResetRequestAll with an
' IsSQLServer bit and returns a ProcResult that records the outcome. Execute follows a fixed
' order: show the hourglass, open the connection, run the command while Proc_InfoMessage gathers
' server messages, then finalise the result. On any exception it calls Finalise with that
' exception and does not rethrow. Its Finally attaches the messages, removes the handler, calls
' CacheExpiry.ExpireProcessRelatedCache and closes the connection.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_PasswordResetRequestAll

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and appended to by Proc_InfoMessage, so it reflects
    ''' only the most recent call.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
   
    Private _CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem)
        Get
            Return _CacheItemList
        End Get
        Set(value As Collections.Concurrent.BlockingCollection(Of CacheItem))
            _CacheItemList = value
        End Set
    End Property

    Private _CacheName As String = "DBUser_PasswordResetRequestAll"
    Friend Property CacheName As String
        Get
            Return _CacheName
        End Get
        Set(value As String)
            _CacheName = value
        End Set
    End Property

    ''' <summary>
    ''' Counts every match, so the property is True only for exactly one item with the ID;
    ''' duplicates give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub   

    ''' <summary>
    ''' With no argument IsSQLServer is False, and it is sent to the procedure as a Bit input.
    ''' </summary>
    Public Function Execute(Optional ByVal IsSQLServer As Boolean = false) As GALROREN.Common.DAL.Framework.ProcResult

        ' parameters
        Dim procParams = New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)

        Dim RequestBy As String = Nothing

        ' Recorded before parameter building so a call counts as activity even if it fails.
        APSV.LastActivityDateTime = Date.Now

        Try
            With procParams
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSQLServer", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsSQLServer))
            End With

            Dim Result As New GALROREN.Common.DAL.Framework.ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequestAll", .RootName = "DBUser_PasswordResetRequestAll", .Parameters = procParams, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

            If Not APSV.ShowDALHourGlass Is Nothing Then
                APSV.ShowDALHourGlass.Invoke()
            End If

            Dim procConnection As New GALROREN.Common.DAL.Framework.Connection
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            Dim time As Long = System.DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder()
            Try
                ' A False return is turned into an exception so the connection error text ends up
                ' in the result through the general catch.
                If procConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New System.Exception(procConnection.ConnectionError)
                End If
                cmd.Connection = procConnection.Conn

                cmd.CommandType = Global.System.Data.CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_PasswordResetRequestAll)
                cmd.CommandText = Result.ProcName
                cmd.Parameters.AddRange(procParams.ToArray)

                ' Attached before ExecuteNonQuery so informational messages raised during the run
                ' reach _infoMessage.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                Result.Finalise(RequestBy, time)
            Catch ex As Microsoft.Data.SqlClient.SqlException
                Result.Finalise(RequestBy, time, , , ex)
            Catch ex As System.Exception
                Result.Finalise(RequestBy, time, , ex)
            Finally
                ' Attached whether the call succeeded or failed, so callers see any messages
                ' gathered before an error.
                Result.Information = _infoMessage
                ' cmd.Connection stays Nothing when opening failed, so the handler is only removed
                ' once it was attached.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If procConnection IsNot Nothing Then
                    procConnection.CloseConn()
                End If
                procConnection.Dispose()
            End Try

            Return Result
        Finally            
            ' Runs after the inner cleanup and also when an exception escapes before the inner
            ' Try, so the hourglass is hidden on every path.
            If Not APSV.HideDALHourGlass Is Nothing Then
                APSV.HideDALHourGlass.Invoke()
            End If
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()

    End Sub
End Class

End Namespace
