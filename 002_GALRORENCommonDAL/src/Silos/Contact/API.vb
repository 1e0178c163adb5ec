' Reads, saves and deletes Contact records through stored procedures and holds read results in an
' in-memory cache. Get reuses a live CacheItem whose ContactID matches, or runs usp_GetContact and
' caches the capped result. Save and Delete build parameter lists, run a non-query and report
' through a Framework.ProcResult that Finalise completes on success or failure. After a successful
' write outside the web host they notify DBWebCacheExpiry, and on every write path they call the
' matching CacheExpiry method. Each public method stamps APSV.LastActivityDateTime and hides the
' hourglass in an outer Finally.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Contact

Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Contact"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts matches, so an id present zero times or twice gives False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Query failures come back as the returned item with Success False rather than as an
    ''' exception, so callers must check Success.
    ''' </summary>
    Public Function [Get](Optional ByVal ContactID As System.Nullable(Of Integer) = Nothing) As CacheItem

        Dim newCacheItem As New CacheItem(ContactID)
        newCacheItem.ProcName = "usp_GetContact"
        newCacheItem.RootName = "Contact"
        newCacheItem.RootDisplayName = "Contact"
        Dim bailOutMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Expire cached items that have "expired"
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' Each entry present at the start is taken once and kept only while its
                ' ExpiryDateTime lies ahead. Of five entries with two expired, three survive.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Sorting by ExpiryDateTime descending makes the most recently cached match win when
            ' several entries share a ContactID.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If ExactMatch(cachedItem.ContactID, ContactID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cachedItem.ContactID, ContactID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' Still Nothing means no cached entry matched, so the database must be queried.
            If newCacheItem.MasterData Is Nothing Then

                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetContact)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetContact)
                ' Timeout, expiry minutes and row cap all come from per-procedure settings looked
                ' up by the usp_GetContact enum value.
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetContact)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks


                ' Set before connecting so that a failed item still records the parameters it
                ' would have sent.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so the general Catch records it
                    ' through Finalise.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
                    cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    resultTable.BeginLoadData()
                    da.Fill(resultTable)
                    resultTable.EndLoadData()
                    Dim RowCount As Integer = resultTable.Rows.Count
                    ' A Nothing MaxRows makes the comparison Nothing and skips the cap. With
                    ' MaxRows 200 and 250 rows, IsMaxRows is set and the first 200 rows are
                    ' stored.
                    If RowCount > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                    End If
                    newCacheItem.MasterData = resultTable

                    ' Cached before Finalise, and only when the fill did not throw.
                    CacheItemList.Add(newCacheItem)
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlClient.SqlException
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' Failed items are returned uncached and skip the max-rows callback.
                If newCacheItem.Success = False Then
                    Return newCacheItem
                End If

            End If

            ' Honor "MaxRows" for data being sent back to the caller
            If newCacheItem.IsMaxRows Then
                ' Applies to reused entries too, since IsMaxRows travels with the cached item.
                APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            Return newCacheItem

        Finally
            ' Hides the indicator on every exit, even when no query ran.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    ''' <summary>
    ''' ContactID is the only two-way parameter. The procedure's value for it becomes ReturnValue,
    ''' which gives the caller the key of the saved row; the other arguments are passed as given.
    ''' </summary>
    Public Function [Save](ByVal AddressID As Nullable(Of Integer), ByVal ClientID As Nullable(Of Integer), ByVal ContactID As Nullable(Of Integer), ByVal Department As String, ByVal EmailAddress As String, ByVal FaxNo As String, ByVal FirstName As String, ByVal IsActive As Boolean, ByVal IsKeyContact As Boolean, ByVal LastName As String, ByVal MobilePhone As String, ByVal Notes As String, ByVal OfficePhone As String, ByVal Position As String, ByVal TitleID As Nullable(Of Integer), ByVal IsWEEE As Boolean, ByVal IsRepatAssetAllOwnerRecipient As Boolean, ByVal IsConsignmentSummaryRecipient As Boolean, ByVal IsForeignAssetRecipient As Boolean, ByVal IsRepatAssetSuggestedOwnerRecipient As Boolean, ByVal IsInvoiceRecipient As Boolean, ByVal IsStatementApprovalRecipient As Boolean) As Framework.ProcResult

        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        Dim procResult As Framework.ProcResult
        Dim bailOutMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        ' This Try has no Catch, so anything thrown while building parameters or the ProcResult
        ' reaches the caller. Only the inner Try turns failures into a Finalised result.
        Try

            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ' InputOutput lets usp_SaveContact write the resulting ContactID back into this
            ' parameter, which is read after ExecuteNonQuery.
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.InputOutput, ContactID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("Department", SqlDbType.VarChar, ParameterDirection.Input, Department))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("FaxNo", SqlDbType.VarChar, ParameterDirection.Input, FaxNo))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsKeyContact", SqlDbType.Bit, ParameterDirection.Input, IsKeyContact))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("Position", SqlDbType.VarChar, ParameterDirection.Input, Position))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsWEEE", SqlDbType.Bit, ParameterDirection.Input, IsWEEE))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsRepatAssetAllOwnerRecipient", SqlDbType.Bit, ParameterDirection.Input, IsRepatAssetAllOwnerRecipient))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsConsignmentSummaryRecipient", SqlDbType.Bit, ParameterDirection.Input, IsConsignmentSummaryRecipient))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsForeignAssetRecipient", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetRecipient))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsRepatAssetSuggestedOwnerRecipient", SqlDbType.Bit, ParameterDirection.Input, IsRepatAssetSuggestedOwnerRecipient))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsInvoiceRecipient", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceRecipient))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("IsStatementApprovalRecipient", SqlDbType.Bit, ParameterDirection.Input, IsStatementApprovalRecipient))

            ' The ProcResult carries the procedure name, parameter list and SAVE type, and it is
            ' the single object returned whether or not the save works.
            procResult = New Framework.ProcResult With {.ProcName = "usp_SaveContact", .RootName = "Contact", .Parameters = sqlParameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}

            ' Shown only after the parameters are built; the outer Finally hides it on every path.
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                ' The timeout comes from the per-procedure setting for usp_SaveContact, and no
                ' caching applies to writes.
                cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveContact), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(sqlParameters.ToArray)

                cmd.ExecuteNonQuery()
                ' A DBNull key makes the save fail even though the procedure already ran. The
                ' exception is caught below and recorded through Finalise.
                If cmd.Parameters.Item("@ContactID").Value Is System.DBNull.Value Then
                    Throw New Exception("No value was returned for ContactID")
                End If
                ' The key is read only after ExecuteNonQuery, when output values are available.
                procResult.ReturnValue = CType(cmd.Parameters.Item("@ContactID").Value, System.Int32?)

                ' Expire cache entries that may have changed on the Server as a consequence of the SAVE
                If APSV.IsWeb = False Then
                    ' Only the non-web host sends this expiry notice, and only after the procedure
                    ' and the key check succeed.
                    APSV.DataLayer.DBWebCacheExpiry.Save(16160)
                End If

                procResult.Finalise(bailOutMsg, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlClient.SqlException
                procResult.Finalise(bailOutMsg, startTicks, Nothing, Nothing, sqlex, False)
            Catch ex As Exception
                procResult.Finalise(bailOutMsg, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success and failure alike, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            ' Returned in every case once built; callers read the outcome from what Finalise
            ' recorded.
            Return procResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    ''' <summary>
    ''' Has the same shape as Save, but ContactID is a plain input and no value is read back.
    ''' </summary>
    Public Function [Delete](ByVal ContactID As Nullable(Of Integer), Optional ClientID As System.Nullable(Of Integer) = Nothing) As Framework.ProcResult

        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        Dim procResult As Framework.ProcResult
        Dim bailOutMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' The row to remove is identified by ContactID alone.
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))

            procResult = New Framework.ProcResult With {.ProcName = "usp_DeleteContact", .RootName = "Contact", .Parameters = sqlParameters, .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteContact), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(sqlParameters.ToArray)

                ' No row count is checked, so a delete that affects no rows still counts as
                ' success when nothing throws.
                cmd.ExecuteNonQuery()

                ' Expire cache entries that may have changed on the Server as a consequence of the DELETE
                If APSV.IsWeb = False Then
                    ' Sent only outside the web host, and only after the procedure ran without
                    ' error.
                    APSV.DataLayer.DBWebCacheExpiry.Save(16154)
                End If

                procResult.Finalise(bailOutMsg, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlClient.SqlException
                procResult.Finalise(bailOutMsg, startTicks, Nothing, Nothing, sqlex, False)
            Catch ex As Exception
                procResult.Finalise(bailOutMsg, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs whether or not the delete succeeded, before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return procResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
