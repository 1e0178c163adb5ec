' Client data access that serves reads from an in-memory cache and runs writes directly against
' the database. Get drops expired entries, returns the newest cached item whose ClientID matches,
' and otherwise runs usp_GetClient, trims the rows to the configured maximum and caches the
' result. Save and Delete each run one stored procedure and then, on every outcome, expire related
' caches. Every call opens its own connection with the credentials given to the constructor, sets
' APSV.LastActivityDateTime, and wraps its work in the shared show and hide hourglass callbacks.
' Each call reports its outcome through Finalise on the result object it returns.
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient


Namespace Silos.Client
''' <summary>
''' The Client Data API.  All data interaction operations are performed via this object.
''' </summary>
Public Class API


    ''' <summary>
    ''' Set once by the constructor and read by every Get, Save and Delete to open a new connection
    ''' for that call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' The backing in memory list of all cached entities is hosted and accessed here.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Client"

    ''' <summary>
    ''' True only when exactly one cached item has this id, so no match and duplicate matches both
    ''' give False; ids come from Date.Now.Ticks at fetch time.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    'Constructors
    ''' <summary>
    ''' Class constructor storing the credentials used to connect to the application SQL server database
    ''' </summary>
    ''' <param name="appDbCredentials">An AppDBCredentials object providing the necessary information to connect to a specific application database.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        ' Only the reference is kept; each call reads Server, Database, UserName and Password from
        ' it when it connects.
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Passing Nothing for ClientID is a valid key of its own: it matches only cached items whose
    ''' ClientID also passes ExactMatch against Nothing. On a cache hit the cached instance itself
    ''' is returned, so every caller holding it shares the same object.
    ''' </summary>
    Public Function [Get](Optional ByVal ClientID As Integer? = Nothing) As CacheItem

        ' This fresh item has no MasterData, which is how the check further down tells "no cache
        ' hit" from a hit.
        Dim Result As New CacheItem(ClientID) With {
            .ProcName = "usp_GetClient",
            .RootName = "Client",
            .RootDisplayName = "Client"
        }

        Dim ErrorMsg As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' The prune pass runs only when at least one item has already expired, so the common
            ' case skips the take-and-re-add loop.
            If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
                ' The count is read once at loop start, and each pass takes one item and puts back
                ' only the live ones. With the default queue ordering every original item is
                ' visited once; for example, three items with one expired leave two after three
                ' passes.
                For i As Integer = 1 To CacheItemList.Count
                    Dim _takenItem As CacheItem = Nothing
                    ' TryTake returns False on an empty collection, and AndAlso then skips the
                    ' expiry check, so nothing is re-added.
                    If CacheItemList.TryTake(_takenItem) AndAlso _takenItem.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(_takenItem)
                    End If
                Next
            End If

#Disable Warning BC42016 ' Implicit conversion from 'DateTime' to 'Long'.
            ' Newest expiry first, so when several entries match the same ClientID the most
            ' recently cached one wins.
            For Each _cacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' Truncated and complete entries are both selected by the same exact ClientID
                ' match.
                If _cacheItem.IsMaxRows Then
                    'Only consider a max rows cache object if the parameters are the same
                    If GeneralHelpers.ExactMatch(_cacheItem.ClientID, ClientID) Then
                        Result = _cacheItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(_cacheItem.ClientID, ClientID) Then
                        Result = _cacheItem
                        Exit For
                    End If
                End If
            Next

            ' Cached items always hold MasterData because they are only added after a fill, so
            ' Nothing here means nothing matched.
            If Result.MasterData Is Nothing Then

                'No prior cached data so retrieve it

                Result.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit are looked up per procedure from the data
                ' layer before the query runs.
                Result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetClient)
                Result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetClient)
                Result.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetClient)

                Dim oConn As New DAL.Framework.Connection
                Dim oCmd As SqlClient.SqlCommand
                Dim oDA As New SqlClient.SqlDataAdapter
                Dim oDT As New DataTable

                'The command start time
                Dim dtCmdStart As Long = Date.Now.Ticks

                ' The parameter list is stored on the result so Finalise and any caller can see
                ' what was sent.
                Result.Parameters = Result.SQLParameters
                Try
                    ' Showing the hourglass here is paired with the outer Finally, which hides it
                    ' on every path, including cache hits where it was never shown.
                    APSV.ShowDALHourGlass?.Invoke()
                    ' OpenConn signals failure by returning False rather than throwing, so its
                    ' message is turned into an exception that the general Catch records.
                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConn.ConnectionError)
                    End If

                    oCmd = New SqlClient.SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = Result.QueryTimeout,
                            .CommandText = Result.ProcName
                        }
                    oCmd.Parameters.AddRange(Result.SQLParameters.ToArray)


                    oDA.SelectCommand = oCmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill; EndLoadData restores them and checks constraints once.
                    oDT.BeginLoadData()
                    oDA.Fill(oDT)
                    oDT.EndLoadData()

                    'Check that maxrows has not been exceeded
                    Dim iRows As Integer = oDT.Rows.Count
                    ' Example: MaxRows 500 and 650 rows returned sets IsMaxRows and keeps the
                    ' first 500 rows. If MaxRows is 0 while rows exist, Take yields nothing and
                    ' CopyToDataTable throws, which the general Catch records as a failure.
                    If iRows > Result.MaxRows Then
                        Result.IsMaxRows = True
                        oDT = oDT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
                    End If
                    ' Setting MasterData before caching means a later Get can recognise this item
                    ' as a hit.
                    Result.MasterData = oDT

                    ' Only a successful fill reaches this point, so failed queries are never
                    ' cached and the next Get retries the database.
                    CacheItemList.Add(Result)

                    ' The start ticks taken before the connection opened are passed so Finalise
                    ' covers the whole command.
                    Result.Finalise(ErrorMsg, dtCmdStart)

                Catch sqlex As SqlClient.SqlException
                    ' SQL errors are passed separately from other exceptions so Finalise can
                    ' record them distinctly.
                    Result.Finalise(ErrorMsg, dtCmdStart, sqlException:=sqlex)
                Catch ex As Exception
                    'Note that was an error getting the data
                    Result.Finalise(ErrorMsg, dtCmdStart, exception:=ex)
                Finally
                    ' The connection is closed and disposed, and the adapter disposed, whether the
                    ' fill succeeded or threw.
                    If oConn IsNot Nothing Then
                        oConn.CloseConn()
                    End If
                    oConn.Dispose()
                    oDA.Dispose()
                End Try
                ' A failed fetch returns at once and skips the max-rows handler; the outer Finally
                ' still hides the hourglass.
                If Not Result.Success Then
                    Return Result
                End If
            End If
            ' This also fires for cache hits, so the handler runs every time a truncated result is
            ' handed out.
            If Result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Result)

        Finally
            ' Runs on every exit path, including the early return above.
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return Result

    End Function


    ''' <summary>
    ''' ClientID is sent as InputOutput, and whatever the procedure writes back into it becomes the
    ''' result's ReturnValue.
    ''' </summary>
    Public Function Save(ByVal ClientID As Integer?, _
                   ByVal ClientName As String, _
                   ByVal IsActive As Boolean, _
                   ByVal MainAddressID As Integer?, _
                   ByVal ClientRef As String, _
                   ByVal IsForeignAssetCheckInPhotoReq As Boolean, _
                   ByVal ClientText As String, _
                   ByVal AccountManagerUID As Integer?, _
                   ByVal CreditDays As Integer?, _
                   ByVal InvoiceFooterText As String, _
                   ByVal InvoiceFrequencyID As Integer?, _
                   ByVal StatementApprovalFinalLimitDays As Integer?, _
                   ByVal StatementApprovalWarningDays As Integer?, _
                   ByVal IsInvoiceByInvoiceType As Boolean, _
                   ByVal IsMixedRepatStockCage As Boolean, _
                   ByVal TrackingCodePrefix As String, _
                   ByVal IsPORefReq As Boolean, _
                   ByVal DefaultClientInvoiceGroupTypeID As Integer?) As ProcResult

        ' The outer Try has no Catch, so an exception while building parameters propagates to the
        ' caller instead of being returned in a result.
        Dim Result As ProcResult
        Dim oParams As New List(Of SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientName", SqlDbType.VarChar, ParameterDirection.Input, ClientName))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientRef", SqlDbType.VarChar, ParameterDirection.Input, ClientRef))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsForeignAssetCheckInPhotoReq", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetCheckInPhotoReq))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientText", SqlDbType.VarChar, ParameterDirection.Input, ClientText))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("CreditDays", SqlDbType.Int, ParameterDirection.Input, CreditDays))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("InvoiceFooterText", SqlDbType.VarChar, ParameterDirection.Input, InvoiceFooterText))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("InvoiceFrequencyID", SqlDbType.Int, ParameterDirection.Input, InvoiceFrequencyID))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("StatementApprovalFinalLimitDays", SqlDbType.Int, ParameterDirection.Input, StatementApprovalFinalLimitDays))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("StatementApprovalWarningDays", SqlDbType.Int, ParameterDirection.Input, StatementApprovalWarningDays))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsInvoiceByInvoiceType", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceByInvoiceType))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsMixedRepatStockCage", SqlDbType.Bit, ParameterDirection.Input, IsMixedRepatStockCage))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TrackingCodePrefix", SqlDbType.VarChar, ParameterDirection.Input, TrackingCodePrefix))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsPORefReq", SqlDbType.Bit, ParameterDirection.Input, IsPORefReq))
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DefaultClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, DefaultClientInvoiceGroupTypeID))

            Result = New ProcResult With {
                .ProcName = "usp_SaveClient",
                .RootName = "Client",
                .Parameters = oParams,
                .ProcType = Enums.ProcType.SAVE
            }

            ' The hourglass appears only after the parameters and result are built, and the outer
            ' Finally hides it.
            APSV.ShowDALHourGlass?.Invoke()

            Dim oConn As New DAL.Framework.Connection
            Dim oCmd As SqlClient.SqlCommand
            Dim dtCmdStart As Long = Date.Now.Ticks

            Try
                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                End If

                oCmd = New SqlClient.SqlCommand With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveClient),
                        .CommandText = Result.ProcName
                    }
                ' The command runs with the same parameter list that is stored on the result.
                oCmd.Parameters.AddRange(oParams.ToArray)


                ' No rows are read back; only the output value of the ClientID parameter is used
                ' afterwards.
                oCmd.ExecuteNonQuery()

                'Update the primary key value in the result object if it is available
                If oCmd.Parameters.Item("@ClientID").Value Is DBNull.Value Then
                    ' The write may already have run, but a missing ClientID still marks the whole
                    ' call as failed through the general Catch.
                    Throw New Exception("No value was returned for ClientID")
                Else
                    ' The returned key is stored so callers can learn the id of a newly created
                    ' row.
                    Result.ReturnValue = CType(oCmd.Parameters.Item("@ClientID").Value, Integer?)
                End If

                ' The web cache expiry record is written only outside web mode.
                If Not APSV.IsWeb Then
                    ' A regular client will maintain its own cache expiry
                    APSV.DataLayer.DBWebCacheExpiry.Save(16159)
                End If

                Result.Finalise(ErrorMsg, dtCmdStart)

            Catch sqlex As SqlClient.SqlException
                Result.Finalise(ErrorMsg, dtCmdStart, sqlException:=sqlex)
            Catch ex As Exception
                'Note that there was an error during processing
                Result.Finalise(ErrorMsg, dtCmdStart, exception:=ex)
            Finally
                ' Related caches expire in Finally, so they are cleared whether the save succeeded
                ' or failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If oConn IsNot Nothing Then
                    oConn.CloseConn()
                End If
                oConn.Dispose()
            End Try

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        ' Callers check the result object, not exceptions, because every error inside the inner
        ' Try is recorded by Finalise.
        Return Result
    End Function

    ''' <summary>
    ''' Deletion follows the same connect, execute and finalise pattern as Save, but sends a single
    ''' input parameter and reads nothing back.
    ''' </summary>
    Public Function Delete(ByVal ClientID As Integer?) As ProcResult

        Dim Result As ProcResult
        Dim oParams As New List(Of SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            oParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

            Result = New ProcResult With {
                .ProcName = "usp_DeleteClient",
                .RootName = "Client",
                .Parameters = oParams,
                .ProcType = Enums.ProcType.DELETE
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim oConn As New DAL.Framework.Connection
            Dim oCmd As SqlClient.SqlCommand
            Dim dtCmdStart As Long = Date.Now.Ticks

            Try
                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                End If

                oCmd = New SqlClient.SqlCommand With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteClient),
                        .CommandText = Result.ProcName
                    }
                oCmd.Parameters.AddRange(oParams.ToArray)


                ' Success here only means the procedure ran without error; no affected-row count
                ' is checked.
                oCmd.ExecuteNonQuery()
                ' As in Save, the web cache expiry record is written only outside web mode.
                If Not APSV.IsWeb Then
                    ' A regular client will maintain its own cache expiry
                    APSV.DataLayer.DBWebCacheExpiry.Save(16153)
                End If

                Result.Finalise(ErrorMsg, dtCmdStart)

            Catch sqlex As SqlClient.SqlException
                Result.Finalise(ErrorMsg, dtCmdStart, sqlException:=sqlex)
            Catch ex As Exception
                'Note that there was an error during processing
                Result.Finalise(ErrorMsg, dtCmdStart, exception:=ex)
            Finally
                ' Delete-related caches expire on every outcome, including a failed connection.
                CacheExpiry.ExpireDeleteRelatedCache()
                If oConn IsNot Nothing Then
                    oConn.CloseConn()
                End If
                oConn.Dispose()
            End Try

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        ' Any error has already been recorded in the result by Finalise, so it is returned rather
        ' than thrown.
        Return Result
    End Function


End Class
End Namespace
