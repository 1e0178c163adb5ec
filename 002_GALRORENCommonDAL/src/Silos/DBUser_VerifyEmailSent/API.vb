' Runs one stored procedure that processes the verify-email-sent step for a database user and
' reports the outcome as a ProcResult instead of throwing. Execute builds a single nullable
' DBUserID input parameter, opens a connection with the credentials given to the constructor and
' runs the procedure as a non-query. Server info messages raised during the run reach
' Proc_InfoMessage, which appends them to a builder that Execute creates fresh each call and
' attaches to the result. Cleanup then expires process-related cache, closes the connection and
' hides the busy indicator.
Namespace Silos.DBUser_VerifyEmailSent
Public Class API

#Region " Class Scope Variables "
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute, filled by Proc_InfoMessage and handed to
    ''' result.Information.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder
#End Region

#Region " Cache-related "
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "DBUser_VerifyEmailSent"

    Default Public Shadows ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id, so zero matches or duplicates
            ' both give False; for example, two items with id 5 count as 2 and return False.
            Return 1 = Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count
        End Get
    End Property

#End Region

#Region " Constructors "
    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " CRUD-type Process Names "
#Region " Process_DBUser_VerifyEmailSent "
    ''' <summary>
    ''' Failures inside the inner Try are recorded in the returned result rather than thrown.
    ''' </summary>
    Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
        Dim sqlParamList As New Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim returnData As String = Nothing

        'Update LastActivityDateTime
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            '-------------------------------------------------
            '1. Build list of SqlParameters to send to the DB
            '-------------------------------------------------

            sqlParamList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

            '-------------------------------------------------------
            '2. Create the ProcResult instance and set headline data
            '-------------------------------------------------------

            Dim result As New GALROREN.Common.DAL.Framework.ProcResult
            result.ProcName = "usp_Permissions_ProcessDBUser_VerifyEmailSent"
            result.RootName = "DBUser_VerifyEmailSent"
            result.Parameters = sqlParamList
            result.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS

            '-----------------------------------
            '3. Open the database and Process it
            '-----------------------------------

            'DB Connection and Command
            'Open the db connection -> Sql Command -> Assign connection & parameters -> Execute command and process results
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim dbConnection As New GALROREN.Common.DAL.Framework.Connection
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            ' Start ticks are passed to Finalise on every path, so success and failure results
            ' both carry a duration.
            Dim start As Long = DateTime.Now.Ticks

            _infoMessage = New System.Text.StringBuilder
            Try

                'Open db connection
                If dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    ' Turns a failed open into an exception so the general Catch records the
                    ' connection error in the result.
                    Throw New Exception(dbConnection.ConnectionError)
                End If

                '-------------------------------------------
                'Assign Connection Parameters to Sql Comand
                '-------------------------------------------

                cmd.Connection = dbConnection.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' Timeout is looked up for this specific procedure, not taken from the connection
                ' default.
                cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_VerifyEmailSent)

                '-------------------------------------------
                'Assign SqlParamters to the SqlCommand object
                '-------------------------------------------

                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(sqlParamList.ToArray)

                'Execute the Process: usp_Permissions_ProcessDBUser_VerifyEmailSent
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' The handler is attached before execution so messages raised while the procedure
                ' runs are captured.
                cmd.ExecuteNonQuery()

                'Update DB CacheExpiry
                If GALROREN.Common.Helpers.APSV.IsWeb = False Then
                    ' Only non-web runs save the cache expiry.
                    GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21275)
                End If

                'Everything is good, so Finalise the ProcResult
                'out: 6. result.returnCode = SQLReturnCode
                'out: 6. result.finished = DateTime.Now
                'out: 6. result.duration = finished - commenced
                result.Finalise(returnData, start)

            Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                ' SqlException is caught ahead of the general Exception so it goes into Finalise's
                ' SQL-specific argument.
                result.Finalise(returnData, start, , , sqlEx)

            Catch ex As Exception
                result.Finalise(returnData, start, , ex, Nothing)

            Finally
                ' Set in Finally so messages gathered before a failure still reach the caller.
                result.Information = _infoMessage
                ' Detaching stops later messages on this connection from being appended to this
                ' instance's builder.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                'Clear Cache on Exit
                CacheExpiry.ExpireProcessRelatedCache()

                'Finally, close the db connection
                If Not dbConnection Is Nothing Then dbConnection.CloseConn()
                dbConnection.Dispose()
            End Try

            Return result
        Finally
            ' The outer Finally hides the indicator even when something before the inner Try, such
            ' as building the parameter, throws.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#End Region

#Region " Private Methods "
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        ' Each server message goes on its own line, in the order it arrives.
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class
End Namespace
