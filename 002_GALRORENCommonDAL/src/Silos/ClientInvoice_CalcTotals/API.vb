' Runs the stored procedure usp_ProcessClientInvoice_CalcTotals and reports the outcome through a
' Framework.ProcResult. Execute builds the SQL parameters, then, when a web user ID is given,
' checks the user lookup, role access and row access in turn, stopping with an error result at the
' first failure. In web mode a call without a user ID is finalised and returned before any
' database work. Otherwise it opens a connection, collects server info messages through
' Proc_InfoMessage, runs the procedure and then clears the related caches through this namespace's
' CacheExpiry before closing the connection.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoice_CalcTotals
    ''' <summary>
    ''' This API is for performing actions on data within the ClientInvoice Table. 
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Used to open a new connection on each Execute call that passes the checks.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' An instance field, replaced at the start of each database call, so it holds only the
        ''' latest call's messages.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ClientInvoice_CalcTotals"

        ''' <summary>
        ''' True only when exactly one cached item has the ID: with no match, or with two items both
        ''' having ID 5, Count is not 1 and the result is False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' ClientID is used only for the row security check and is not sent to the procedure;
        ''' OverrideQueryTimeout replaces the configured timeout.
        ''' </summary>
        Public Function Execute(Optional ClientInvoiceID? As Integer = Nothing, Optional IsUpdated As Boolean = False, Optional IsOvernight As Boolean = False, Optional WebUID? As Integer = Nothing, Optional ClientID? As Integer = Nothing, Optional OverrideQueryTimeout? As Integer = Nothing) As Framework.ProcResult
            Dim sqlParams As New List(Of SqlParameter)
            Dim securityUser As String = Nothing
            ' The activity time is set before any check, so rejected calls also update it.
            APSV.LastActivityDateTime = Date.Now
            Try
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsUpdated", SqlDbType.Bit, ParameterDirection.Input, IsUpdated))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim res As New Framework.ProcResult With {.ProcName = "usp_ProcessClientInvoice_CalcTotals", .RootName = "ClientInvoice_CalcTotals", .Parameters = sqlParams, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' Web callers must identify a user; the result is finalised with its sixth
                ' argument set and returned without touching the database.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    res.Finalise(, , , , , True)
                    Return res
                End If

                If WebUID.HasValue Then
                    ' The user row supplies the security user name and role ID used by the later
                    ' checks; this assumes the lookup returned at least one row.
                    Dim response As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not response.Success Then
                        res.Finalise(securityUser, , response.ExtendedErrorMessage)
                        Return res
                    End If
                    securityUser = response.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' For both the role check and the row check, an empty result counts as a
                    ' denial, just as a failed call does.
                    response = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, response.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    If Not response.Success Then
                        res.Finalise(securityUser, , response.ExtendedErrorMessage)
                        Return res
                    ElseIf GeneralHelpers.IsEmpty(response.Data) Then
                        res.Finalise(securityUser, , "The current user does not have role security permission to edit this data")
                        Return res
                    End If
                    response = APSV.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not response.Success Then
                        res.Finalise(securityUser, , response.ExtendedErrorMessage)
                        Return res
                    ElseIf GeneralHelpers.IsEmpty(response.Data) Then
                        res.Finalise(securityUser, , "The current user does not have row security permission to edit this data")
                        Return res
                    End If
                End If

                ' Shown only once the checks pass, while the outer Finally hides it on every
                ' return path, early ones included.
                APSV.ShowDALHourGlass?.Invoke()

                Dim con As New Framework.Connection, cmd As New SqlCommand

                ' Ticks are taken before the connection opens, so the time passed to Finalise
                ' includes connecting.
                Dim startTicks As Long = Date.Now.Ticks
                _infoMessage = New StringBuilder()
                Try
                    ' A failed open is turned into an exception so it goes through the general
                    ' Catch with the connection's error text.
                    If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)
                    cmd.Connection = con.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' With OverrideQueryTimeout = 300 the command waits 300 seconds; without it,
                    ' the configured timeout for this procedure is used.
                    cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoice_CalcTotals))
                    cmd.CommandText = res.ProcName
                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    ' The handler is attached before execution so server messages raised by the
                    ' procedure land in _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ' Runs only after ExecuteNonQuery returns without error and only outside web
                    ' mode, saving a web cache expiry entry with a fixed ID.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21837)
                    res.Finalise(securityUser, startTicks)
                Catch ex As SqlException
                    res.Finalise(securityUser, startTicks, , , ex)
                Catch ex As Exception
                    res.Finalise(securityUser, startTicks, , ex)
                Finally
                    ' Collected messages are attached whether the call succeeded or failed.
                    res.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Because this sits in Finally, the caches are cleared whether the procedure
                    ' succeeded or threw.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If con IsNot Nothing Then con.CloseConn()
                    con.Dispose()
                End Try

                Return res
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is added on its own line; the builder is created just before
        ''' connecting, so it exists whenever this fires.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Clears a shorter set of caches than the AddSeparate version, leaving out the per-charge-type
    ''' line views and the pending and simple summary lists.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called from Execute's Finally block after each run that gets as far as the database.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
