Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_StatementApproved
  ''' <summary>
  ''' This class runs usp_ProcessClientInvoice_StatementApproved and applies role and row security
  ''' checks to callers that supply a WebUID.
  ''' </summary>
  Public Class API


#Region " Class Level Fields "
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region

#Region " Properties "
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_StatementApproved"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' This is True only when exactly one item matches, so a duplicate id gives False.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      ' store dbCredentials in class field
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Functions"

    Public Function Execute(
        Optional ByVal ClientInvoiceID As System.Nullable(Of Int32) = Nothing,
        Optional ByVal ApprovalMethodID As System.Nullable(Of Int32) = Nothing,
        Optional ByVal ApprovalNotes As String = Nothing,
        Optional ByVal StatementApprovedByContactID As System.Nullable(Of Int32) = Nothing,
        Optional ByVal WebUID As System.Nullable(Of Int32) = Nothing,
        Optional ByVal ClientID As System.Nullable(Of Int32) = Nothing
    ) As ProcResult

      ' declare paramList and Return Value
      Dim paramList As New List(Of SqlClient.SqlParameter)
      ' Despite its name, this holds the user's composite user name once the WebUID lookup
      ' succeeds, and it is passed as the first argument to every Finalise call. It stays Nothing
      ' when no WebUID is given.
      Dim procName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      ' The outer Finally runs HideDALHourGlass on every exit, including the early security
      ' returns that happen before ShowDALHourGlass is called.
      Try

        ' add parameters to paramList
        paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceID))
        paramList.Add(ParameterHelper.CreateParameter("ApprovalMethodID", SqlDbType.Int, ParameterDirection.Input, ApprovalMethodID))
        paramList.Add(ParameterHelper.CreateParameter("ApprovalNotes", SqlDbType.VarChar, ParameterDirection.Input, ApprovalNotes))
        paramList.Add(ParameterHelper.CreateParameter("StatementApprovedByContactID", SqlDbType.Int, ParameterDirection.Input, StatementApprovedByContactID))
        ' ClientID is not sent to the procedure; it is only used for the row security lookup
        ' below.
        paramList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' declare proc result object
        Dim returnValue As New ProcResult With {
            .ProcName = "usp_ProcessClientInvoice_StatementApproved",
            .RootName = "ClientInvoice_StatementApproved",
            .Parameters = paramList,
            .ProcType = ProcType.PROCESS
        }

        ' check/set row security
        If APSV.IsWeb And Not WebUID.HasValue Then
          ' Web callers without a WebUID are rejected before any database call.
          returnValue.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return returnValue
        End If
        ' A WebUID triggers the role and row checks even for non-web callers.
        If WebUID.HasValue Then

          ' WebUID is supplied so call the database in order to check some security bits

          ' declare webCache object for re-use
          Dim webCache As CacheItem

          ' get the user record for the supplied WebUID from the db
          webCache = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

          ' validate the cache
          If Not webCache.Success Then
            ' procName is still Nothing at this point, because the user record was not read.
            returnValue.Finalise(procName, Nothing, webCache.ExtendedErrorMessage, Nothing, Nothing, False)
            Return returnValue
          End If

          ' get and store the current user id from the webCache object for use later in this method
          procName = webCache.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

          ' obtain writeable cache object for the user's role
          webCache = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, webCache.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

          ' validate the cache
          If Not webCache.Success Then
            returnValue.Finalise(procName, Nothing, webCache.ExtendedErrorMessage, Nothing, Nothing, False)
            Return returnValue
          End If

          ' check that the current user record in the webCache object has access
          ' to this process / screen.  This call will always return a single row.
          If Common.Helpers.GeneralHelpers.IsEmpty(webCache.Data) Then
            ' no records were returned.  The current user does not have role security permission to the data so doens't
            ' have permission to write data any changes in the context of the screen
            returnValue.Finalise(procName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return returnValue
          End If

          ' obtain the rows for the supplied ClientID and WebUID so that row security can be established
          webCache = APSV.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          ' validate the cache
          If Not webCache.Success Then
            returnValue.Finalise(procName, Nothing, webCache.ExtendedErrorMessage, Nothing, Nothing, False)
            Return returnValue
          End If

          ' check that the current user record in the webCache object has access
          ' to this process / screen.
          If Common.Helpers.GeneralHelpers.IsEmpty(webCache.Data) Then
            ' no records were returned.  The current user does not have row security permission to the data so doens't
            ' have permission to write data any changes in the context of the screen
            returnValue.Finalise(procName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return returnValue
          End If
        End If

        ' show process hour glass
        APSV.ShowDALHourGlass?.Invoke()

        ' declare and create db connection
        Dim conn As New Framework.Connection

        ' comm is declared outside the Try so that the Finally can reach its Connection.
        Dim comm As New SqlClient.SqlCommand
        Dim infoMessage As System.Text.StringBuilder = Nothing
        Dim infoHandler As SqlClient.SqlInfoMessageEventHandler = Sub(sender As Object, e As SqlClient.SqlInfoMessageEventArgs) infoMessage.AppendLine(e.Message)

        ' capture the current date time so that it can be inserted in the Audit Trail 
        Dim execStart As Long = DateTime.Now.Ticks

        ' now open a database connection and commit the add, update and/or delete queries within a transaction block
        Try

          ' open db connection
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' A failed open is handled by the general Exception catch below.
            Throw New Exception(conn.ConnectionError)
          End If

          ' setup command and add parameters
          comm.Connection = conn.Conn
          comm.CommandType = System.Data.CommandType.StoredProcedure
          ' The same value 22220 is passed to DBWebCacheExpiry.Save below.
          comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoice_StatementApproved)
          comm.CommandText = returnValue.ProcName
          comm.Parameters.AddRange(paramList.ToArray)

          ' instanciate a String Builder object to capture any Print messages returned by the 
          ' stored procedure and add a handler for an SQL message
          infoMessage = New System.Text.StringBuilder
          ' The handler appends each Print or info message to infoMessage, which is copied into
          ' Information in the Finally.
          AddHandler comm.Connection.InfoMessage, infoHandler

          ' execute query
          comm.ExecuteNonQuery()

          ' look for returned parameters
          If comm.Parameters("@ClientInvoiceID").Value Is DBNull.Value Then
            ' DBNull cannot be cast to Nullable(Of Int32), so a null output parameter is mapped to
            ' Nothing here.
            returnValue.ReturnValue = Nothing
          Else
            returnValue.ReturnValue = DirectCast(comm.Parameters("@ClientInvoiceID").Value, System.Nullable(Of Int32))
          End If

          ' update the DBWebCacheExpiry table as the final step in the Try block
          If (Not APSV.IsWeb) Then APSV.DataLayer.DBWebCacheExpiry.Save(22220)

          ' return response
          returnValue.Finalise(procName, execStart, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException

          ' handle any SQL Exception.  Exceptions thrown by the DB will be captured here 
          returnValue.Finalise(procName, execStart, Nothing, Nothing, ex, False)

        Catch ex As Exception

          ' handle any standard VB Exceptions
          returnValue.Finalise(procName, execStart, Nothing, ex, Nothing, False)

        Finally

          ' capture the information messages generated by the process
          returnValue.Information = infoMessage

          ' only attempt to remove the handler if comm.Connection has been instanciated
          If comm.Connection IsNot Nothing Then
            ' comm.Connection is only set after OpenConn succeeds, so it is still Nothing when the
            ' open fails.
            RemoveHandler comm.Connection.InfoMessage, infoHandler
          End If

          ' Halleluya at last we made it.  We can now clear the WCS cache relative to this process
          CacheExpiry.ExpireProcessRelatedCache()

          ' finally, close the DB connection
          If Not conn Is Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        ' return response of insert or update
        Return returnValue

      Finally

        ' hide process hour glass
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function


#End Region

  End Class
End Namespace
