Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports System.Text.RegularExpressions
Imports GALROREN.Common.DAL.Silos
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers

Partial Public Class AppDBService

#Region "Database Initialisation and Connection"

  ''' <summary>
  ''' The connection used for all calls to the database.
  ''' </summary>
  Public Property DBConnection As Connection

  ''' <summary>
  ''' Indicates whether the connected server is a SQL Azure server.
  ''' </summary>
  Public Property IsAzure As Boolean

  ''' <summary>
  ''' Indicates whether the connected database is a live database.
  ''' </summary>
  Public Property IsLiveDatabase As Boolean

  ''' <summary>
  ''' Indicates whether the connected server is a live server.
  ''' </summary>
  Public Property IsLiveServer As Boolean

  ''' <summary>
  ''' Opens the connection to the database and, on first connection, downloads the DBProcData
  ''' and the configuration data.
  ''' </summary>
  ''' <param name="dbServer">The database server.</param>
  ''' <param name="dbName">The database name.</param>
  ''' <param name="dbUser">The database user.</param>
  ''' <param name="dbUserPassword">The database user's password.</param>
  ''' <returns>True if the connection was opened and initialised successfully.</returns>
  Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean
    If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then
      Return False
    End If
    ' This query runs before the DBProcData table is loaded, so it cannot depend on per-procedure
    ' settings.
    Dim edition As CacheItem = ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition")
    If Not edition.Success Then
      DBConnection.ConnectionError = edition.UserErrorMessage(Nothing)
      Return False
    End If
    If edition.IsEmpty Then
      DBConnection.ConnectionError = edition.EmptyDataErrorMessage
      Return False
    End If
    ' The edition is trimmed and compared exactly; any other edition text leaves IsAzure False.
    IsAzure = edition.Data.Rows(0).Field(Of String)("ServerEdition").Trim() = "SQL Azure"
    ' For master, neither DBProcData nor the config row is loaded, so the live flags are left
    ' unchanged.
    If dbName <> "master" Then
      ' DBProcData is downloaded once per instance, and later OpenConn calls reuse it.
      If _dbProcDataData Is Nothing Then
        Dim procData As CacheItem = DBProcData.[Get](Nothing)
        If Not procData.Success Then
          DBConnection.ConnectionError = procData.UserErrorMessage(Nothing)
          Return False
        End If
        If procData.IsEmpty Then
          DBConnection.ConnectionError = procData.EmptyDataErrorMessage
          Return False
        End If
        _dbProcDataData = procData.Data
      End If
      ' The config row is read only until a read succeeds, after which the live flags stay fixed.
      ' A failure here keeps the loaded DBProcData, so a retry only refetches the config.
      If Not _isInitialised Then
        Dim configData As CacheItem = Config.[Get](Nothing)
        If Not configData.Success Then
          DBConnection.ConnectionError = configData.UserErrorMessage(Nothing)
          Return False
        End If
        ' Exactly one config row is required; zero or several rows fail the connection.
        If Not configData.IsSingleRow Then
          DBConnection.ConnectionError = configData.SingleRowDataErrorMessage
          Return False
        End If
        IsLiveDatabase = configData.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE)
        IsLiveServer = configData.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVESERVER)
        _isInitialised = True
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Closes the connection to the database.
  ''' </summary>
  Public Sub CloseConn()
    DBConnection.CloseConn()
  End Sub

#Region "DBProcData"

  ''' <summary>
  ''' Gets the query-timeout value(in Seconds) for a specified ProcID.
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>The configured HData query timeout for the current client.</returns>
  Friend Function GetQueryTimeout(ProcID As Integer) As Integer
    Const DEFAULT_TIMEOUT As Integer = 30
    ' This is a special case of timeout calling the DBROUTINE table. Changing the timeout for 
    ' DBROUTINE should not be required as the cached data saves frequently requesting it from
    ' the database and doing so perpetuates the risk of getting blocked out, so only add another
    ' special case for this value if absolutely necessary, and think twice first.
    If ProcID = 18521 Then ' DBROUTINE
      Return DEFAULT_TIMEOUT
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' The default applies both when no row matches ProcID and when QueryTimeout is null.
    Return If(row?.Field(Of Integer?)(Silos.DBProcData.Fields.QUERYTIMEOUT), DEFAULT_TIMEOUT)
  End Function

  ''' <summary>
  ''' Returns a CacheExpiryMins value obtained by calling p_SilicoDB_get_all_DBProcData 
  ''' for the given procId. 
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>the CacheExpiryMins value in minutes for the passed proc</returns>
  Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer

    Const DEFAULT_CACHE_EXPIRY_MINS As Integer = 900 ' 15 Hours
    ' DBROUTINE gets the fixed default without consulting DBProcData, for the same reason as the
    ' query timeout.
    If ProcID = 18521 Then ' DBROUTINE
      Return DEFAULT_CACHE_EXPIRY_MINS
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' The default applies both when no row matches ProcID and when CacheExpiryMins is null.
    Return If(row?.Field(Of Integer?)(Silos.DBProcData.Fields.CACHEEXPIRYMINS), DEFAULT_CACHE_EXPIRY_MINS)

  End Function

  ''' <summary>
  ''' Returns a MaxRows value obtained by calling p_SilicoDB_get_all_DBProcData 
  ''' for the given procId. 
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>the MaxRows value for the passed proc.</returns>
  Friend Function GetMaxRows(ProcID As Integer) As Integer?
    ' DBROUTINE never gets a row limit from DBProcData.
    If ProcID = 18521 Then
      Return Nothing
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' This is Nothing both when no row matches ProcID and when MaxRows is null.
    Dim maxRows? As Integer = row?.Field(Of Integer?)(Silos.DBProcData.Fields.MAXROWS)
    If maxRows.HasValue Then
      Return maxRows
    Else
      Return Nothing
    End If
  End Function

#End Region

#End Region

#Region "Properties get/set"
  ''' <summary>
  ''' A property which collects the SQLInfomessages pr print statements from db procedures' execution
  ''' </summary>
  ''' <remarks>The property InfoMessage is used to check if a store procedure code is commented or not
  ''' by checking for the print statement "Caution: Changing any part of an object name could break scripts and stored procedures."
  ''' </remarks>
  Public Property InfoMessage() As System.Text.StringBuilder
    Get
      Return _InfoMessage
    End Get
    Set(ByVal Value As System.Text.StringBuilder)
      _InfoMessage = Value
    End Set
  End Property
#End Region

#Region "Proc_InfoMessage Subroutines - Event handlers"


  ''' <summary>
  ''' Gets a print result after executing a db procedure
  ''' </summary>
  ''' <param name="e">SQLInfoMessageEventArgs</param>
  ''' <remarks>
  ''' This subroutine is triggered once a db procedure has been executed so we can have the Proc_Info messages
  ''' at the time of calling the ExecuteSQLCommand function.
  ''' </remarks>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    ' We don't log potential caution when commenting out the Sp as some other test are failing
    ' The caution is "Caution: Changing any part of an object name could break scripts and stored procedures."
    If e.Message <> "Caution: Changing any part of an object name could break scripts and stored procedures." Then
      InfoMessage.AppendLine(e.Message)
    End If
  End Sub

#End Region

#Region "DBService Worker Methods"

#Region "ExecuteSqlCommand"

  ''' <summary>
  ''' Execute a SQL Command ie: Insert or Update statement and return the execution status.
  ''' </summary>
  ''' <param name="sql">SQL Command to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <param name="isHideParameterText">Optional parameter to hide parameter text</param>
  ''' <remarks>This function is only designed to handle the formatting, and it is up to the calling
  ''' procedure to ensure that the text data is being correctly parsed. To maintain correct locale
  ''' handling, such as formatting dates and Decimals correctly with decimal point versus comma, this
  ''' functionality is available through the user configurable locale settings, which for convenience 
  ''' are stored in the [RegionCulture] of the [UserInfos] table ?..</remarks>
  Public Function ExecuteSqlCommand(sql As String, Optional timeout As Integer? = Nothing, _
  Optional isHideParameterText As Boolean = False) As ProcResult
    ' Ticks are taken before the command is built, so the elapsed time includes setup.
    Dim startTicks As Long = Date.Now.Ticks
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    cmd.CommandText = sql
    Dim result As New ProcResult With {
                                .CommandText = sql,
                                .IsHideParameterText = isHideParameterText
                                }
    ' InfoMessage must already be assigned; it is cleared so only this command's messages are
    ' collected.
    InfoMessage.Clear()
    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    ' With no timeout given, the command keeps the SqlCommand default of 30 seconds.
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      cmd.ExecuteNonQuery()
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch ex As SqlException
      result.Finalise(Nothing, startTicks, Nothing, Nothing, ex, False)
    Catch ex As Exception
      result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
    Finally
      ' The same builder instance is handed to the result, so the next command's Clear also
      ' empties the text seen through this result.
      result.Information = InfoMessage
      If cmd.Connection IsNot Nothing Then
        ' The handler is removed on every path so that handlers do not accumulate on the shared
        ' connection across calls.
        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' The shared connection is closed after each command; ExecuteSqlSelect leaves it open.
        cmd.Connection.Close()
      End If
      cmd.Connection = Nothing
      cmd = Nothing
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Execute a SQL Command or Script made of different commands ie: multiple Insert, Update or Delete statements
  ''' seperated by a "GO" in a database transaction.
  ''' <example>For example: delete from user, delete from contact, delete from user_contact(Each seperated with a GO) </example>
  ''' </summary>
  ''' <param name="sql">SQL Command to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <returns>An execution status of the database ProcResult</returns>
  ''' <remarks>This function is only designed to handle the formatting, and it is up to the calling
  ''' procedure to ensure that the text data is being correctly parsed. To maintain correct locale
  ''' handling, such as formatting dates and Decimals correctly with decimal point versus comma, this
  ''' functionality is available through the user configurable locale settings, which for convenience 
  ''' are stored in the [RegionCulture] of the [UserInfos] table.
  ''' This function should be use to execute a long running script in a database transaction to avoid 
  ''' any disaster recovery. Et, if for any reason the long script stopped or a connection is lost,
  ''' a rollback will apply as a SQL   transaction has a kinding of "ALL or NOTHING".
  ''' </remarks>
  Public Function ExecuteSqlScript(sql As String, Optional timeout As Integer? = Nothing) As ProcResult
    Dim startTicks As Long = Date.Now.Ticks
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    ' The transaction is started on the shared connection, so OpenConn must have succeeded before
    ' this call.
    Dim SqlTrans As SqlTransaction = DBConnection.Conn.BeginTransaction()
    Dim result As New ProcResult With {.CommandText = sql}
    ' InfoMessage must already be assigned; it is cleared so only this script's messages are
    ' collected.
    InfoMessage.Clear()
    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      ' The added CRLF lets a final "GO" with no trailing newline still match. For example
      ' "A\r\nGO" becomes "A\r\nGO\r\n", which splits into "A\r\n" and "".
      sql = sql & vbCrLf
      'Any file "Database Script" that doesn't end with a "GO"
      'will throw "A Sql Script must end with a line containing only 'GO'"
      For Each str As String In Regex.Split(sql, "GO\r\n")
        ' Empty pieces, such as the one after the final GO, are skipped rather than sent as empty
        ' batches.
        If str <> "" Then
          ' Every batch runs in the same transaction. SqlClient rejects a command on a connection
          ' with a pending local transaction unless this is set.
          cmd.Transaction = SqlTrans
          cmd.CommandText = str
          cmd.ExecuteNonQuery()
        End If
      Next
      ' Commit happens only after every batch has succeeded, so a failure in any batch leaves none
      ' of them committed.
      SqlTrans.Commit()
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch sqlEx As SqlException
      Try
        ' The transaction's Connection is Nothing once it has completed or its connection is gone.
        ' Rollback is only attempted while it still has one.
        If SqlTrans.Connection IsNot Nothing Then
          SqlTrans.Rollback()
        End If
        result.Finalise(Nothing, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As SqlException
        'If the connection dies, this sub will be executed
        result.Finalise(Nothing, startTicks, Nothing, Nothing, ex, False)
      End Try
    Catch ex As Exception
      Try
        If SqlTrans.Connection IsNot Nothing Then
          SqlTrans.Rollback()
        End If
        result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
      Catch sqlEx As SqlException
        'If the connection dies, this sub will be executed
        result.Finalise(Nothing, startTicks, Nothing, Nothing, sqlEx, False)
      End Try
    Finally
      ' The same builder instance is handed to the result, so the next command's Clear also
      ' empties the text seen through this result.
      result.Information = InfoMessage
      If cmd.Connection IsNot Nothing Then
        ' The handler is removed on every path so that handlers do not accumulate on the shared
        ' connection across calls.
        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' The shared connection is closed after each script; ExecuteSqlSelect leaves it open.
        cmd.Connection.Close()
      End If
    End Try
    Return result

  End Function

#End Region

#Region "ExecuteSqlSelect"

  ''' <summary>
  ''' Execute a SQL Select statement against the database and return the data retrieved.
  ''' </summary>
  ''' <param name="sql">SQL Select statement to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <remarks>The function is only designed to load a single data table, to make connceptually
  ''' simple to deal with results. If in future we find a need to load multiple tables in a single
  ''' call, then a mechanism could be implemented here to achieve it and the results placed in the
  ''' ProcResult object. The single table could still be extracted from that object in the calling
  ''' function, but should remain default.<br/>
  ''' NB: In debug mode it is possible to see the resultant data in the raw SQL Output window</remarks>
  Public Function ExecuteSqlSelect(sql As String, Optional timeout As Integer? = Nothing) As CacheItem
    Dim startTicks As Long = Date.Now.Ticks
    Dim adp As New SqlDataAdapter
    Dim masterTable As New DataTable
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    Dim result As New CacheItem With {.SelectCommand = sql}
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      cmd.CommandText = sql
      adp.SelectCommand = cmd
      ' Suspending notifications and constraints during the fill speeds up loading large results.
      masterTable.BeginLoadData()
      adp.Fill(masterTable)
      masterTable.EndLoadData()
      result.MasterData = masterTable
      ' The load time in ticks identifies this cache item.
      result.CacheItemID = Date.Now.Ticks
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch odbcEx As SqlException
      result.Finalise(Nothing, startTicks, Nothing, Nothing, odbcEx, False)
    Catch ex As Exception
      result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
    Finally
      adp.Dispose()
      masterTable.Dispose()
    End Try
    Return result
  End Function

#End Region

#End Region

End Class
