' Reads and saves asset check-in records through stored procedures, and keeps the results of reads
' in an in-memory cache for each instance. Get first checks web access and resolves the caller's
' user name. It then drops expired cache entries and returns a matching cached item, or fills a
' new one from usp_GetAssetCheckIn and adds it to the cache. Save checks web access and role
' permission, runs usp_SaveAssetCheckIn and reads back the record ID. Once the procedure has been
' attempted, Save clears the related caches through CacheExpiry whether or not it succeeded. Both
' methods report their outcome through Finalise on the result object, and both hide the hourglass
' on every exit.
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckIn
    Public Class API

#Region "Constructor Logic"

        Friend Property CacheName As String = "AssetCheckIn"

        ''' <summary>
        ''' Holds every cached Get result. Get removes expired entries and adds new ones, and
        ''' CacheExpiry clears the whole list after any save that reaches the database.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' True only when exactly one cached item carries this CacheItemID; zero matches and
        ''' duplicate matches both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' These credentials open every connection used by Get and Save.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials

        End Sub


#End Region

#Region "GET Logic"

        ''' <summary>
        ''' Both arguments are optional. When the method returns, the caller checks Success on the
        ''' returned item and finds the rows in MasterData, whether they came from the cache or from
        ''' the database.
        ''' </summary>
        Public Function [Get](Optional ByVal AssetCheckInID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item keyed by the requested ID. A cache hit replaces it;
            ' otherwise it is filled from the database below.
            Dim c As New CacheItem(AssetCheckInID)
            c.ProcName = "usp_GetAssetCheckIn"
            c.RootName = "AssetCheckIn"
            c.RootDisplayName = "AssetCheckIn"
            Dim sUserName As String = Nothing

            ' Recorded on every call, including calls refused just below.
            APSV.LastActivityDateTime = Date.Now

            Try
                'get not allowed on web unless webuid passed across
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    ' The item goes back with no data. The last Finalise argument is True only on
                    ' this refusal path.
                    c.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return c
                End If

                'if web uid passed across, load user and role information
                If WebUID.HasValue Then
                    ' A successful lookup is expected to have at least one row, because row 0 is
                    ' read below.
                    Dim y = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not y.Success Then
                        ' sUserName is still Nothing here, so the failure is recorded without a
                        ' user name.
                        c.Finalise(sUserName, Nothing, y.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return c
                    End If

                    sUserName = y.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If


                'expire cache
                For i As Integer = 1 To CacheItemList.Count
                    ' Count is read once, so each item present at the start is taken exactly once,
                    ' and the collection's default queue order sends kept items to the back.
                    ' Example: with three items of which one has passed its ExpiryDateTime, three
                    ' takes and two re-adds leave two items.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Try and take the data from the cache. 
                For Each item As CacheItem In (From cacheItem In CacheItemList Order By cacheItem.ExpiryDateTime Descending)


                    'now the bit edited for each different proc type
                    If item.IsMaxRows Then
                        ' Both branches match on AssetCheckInID through GeneralHelpers.ExactMatch.
                        ' Because the query sorts by ExpiryDateTime descending, the
                        ' latest-expiring match wins when several exist.
                        If GeneralHelpers.ExactMatch(item.AssetCheckInID, AssetCheckInID) Then
                            ' A hit replaces c entirely. Cached items always have MasterData set,
                            ' so the database block below is skipped.
                            c = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.AssetCheckInID, AssetCheckInID) Then
                            c = item
                            Exit For
                        End If
                    End If

                Next

                'here if we have not retrieved any data so got to the database and get it
                If c.MasterData Is Nothing Then
                    'set parameters and misc c values
                    c.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit come from per-procedure settings. The
                    ' ID set just above from Date.Now.Ticks is the key that CacheExists looks up.
                    c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetCheckIn)
                    c.CacheExpiryMins = New Integer?(APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetCheckIn))
                    c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetCheckIn)

                    Dim cn As New Framework.Connection
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter()
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    'use a variable so we we don't keep hitting c.Parameters which does a resynthesise for each call
                    c.Parameters = c.SQLParameters

                    ' A SqlException goes to Finalise in the fifth argument and any other
                    ' exception in the fourth, so neither escapes to the caller.
                    Try

                        'show hourglass
                        APSV.ShowDALHourGlass?.Invoke()

                        'open connection 
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Sends a failed open to the general catch below, carrying the
                            ' connection's error text.
                            Throw New Exception(cn.ConnectionError)
                        End If

                        'set up command
                        cmd = New Microsoft.Data.SqlClient.SqlCommand()
                        cmd.Connection = cn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = c.QueryTimeout
                        cmd.CommandText = c.ProcName
                        ' SQLParameters builds a new list on every read, so the command gets fresh
                        ' parameter objects, separate from the ones stored in c.Parameters.
                        cmd.Parameters.AddRange(c.SQLParameters.ToArray)

                        'set up adapter
                        da.SelectCommand = cmd

                        'load the data
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'mark as maxrows if needs be
                        If dt.Rows.Count > c.MaxRows Then
                            ' Fill returns every row and the table is cut down afterwards.
                            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                            ' True and the first 500 rows are kept. If MaxRows is Nothing, the
                            ' nullable comparison yields Nothing, which If treats as False, so
                            ' nothing is trimmed.
                            c.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(c.MaxRows.Value).CopyToDataTable
                        End If

                        'cache the data
                        c.MasterData = dt
                        ' MasterData is set before the item is added, so any cached item counts as
                        ' a hit above. A failed fill never reaches this line, so errors are not
                        ' cached.
                        CacheItemList.Add(c)

                        c.Finalise(sUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        c.Finalise(sUserName, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        c.Finalise(sUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns here, before the max-rows handler runs. Cache hits and
                    ' successful loads both continue, so the handler also fires for a trimmed item
                    ' taken from the cache.
                    If Not c.Success Then
                        Return c
                    End If
                End If

                'here we have a full master dataset and hold a list of rows that represent the slaves.
                'execute IsMaxRows Delegate if assigned
                If c.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(c)

                Return c
            Finally
                ' Runs on every exit, including the web refusal that returned before the hourglass
                ' was shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

#Region "LIST Logic"

#End Region

#Region "SAVE Logic"

        ''' <summary>
        ''' Failures are recorded on the returned ProcResult rather than thrown once the parameters
        ''' are built. ReturnValue holds the AssetCheckinID the procedure writes back.
        ''' </summary>
        Public Function Save(ByVal AssetCheckinID As Integer?, ByVal AssetModel As String, ByVal AssetSerialNo As String, ByVal Badge As String, ByVal Label As String, ByVal Manufacturer As String, ByVal ManufacturerSerialNo As String, ByVal ManufactureYear As Integer?, ByVal ModuleSerialNo As String, ByVal UniqueIdentifier As String, ByVal WebUID As Integer?, ByVal HasAttachedAsset As Boolean) As Framework.ProcResult
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim UserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' This is the only InputOutput parameter, and its value after execution becomes
                ' the return value.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetCheckinID", SqlDbType.Int, ParameterDirection.InputOutput, AssetCheckinID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetModel", SqlDbType.NVarChar, ParameterDirection.Input, AssetModel))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.NVarChar, ParameterDirection.Input, AssetSerialNo))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("Badge", SqlDbType.NVarChar, ParameterDirection.Input, Badge))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("Label", SqlDbType.NVarChar, ParameterDirection.Input, Label))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("Manufacturer", SqlDbType.NVarChar, ParameterDirection.Input, Manufacturer))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerSerialNo", SqlDbType.NVarChar, ParameterDirection.Input, ManufacturerSerialNo))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ModuleSerialNo", SqlDbType.NVarChar, ParameterDirection.Input, ModuleSerialNo))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("UniqueIdentifier", SqlDbType.NVarChar, ParameterDirection.Input, UniqueIdentifier))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("HasAttachedAsset", SqlDbType.Bit, ParameterDirection.Input, HasAttachedAsset))
                ' The result object is built before the checks so that every refusal below can be
                ' reported through it.
                Dim pr As New Framework.ProcResult With {.ProcName = "usp_SaveAssetCheckIn", .RootName = "AssetCheckIn", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                'save not allowed on web unless webuid passed across
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    ' Refused before any lookup or database work. The last Finalise argument is
                    ' True only on this path.
                    pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return pr
                End If

                'if web uid passed across, load user and check write access
                If WebUID.HasValue Then
                    Dim z = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not z.Success Then
                        pr.Finalise(UserName, Nothing, z.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return pr
                    End If
                    ' A successful user lookup is expected to have at least one row.
                    UserName = z.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                    ' Passes the fixed value 523 and the user's role ID to the role check. A
                    ' successful but empty result is treated as lacking permission to edit.
                    z = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, z.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not z.Success Then
                        pr.Finalise(UserName, Nothing, z.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return pr
                    Else
                        If GeneralHelpers.IsEmpty(z.Data) Then
                            pr.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return pr
                        End If
                    End If
                End If


                ' Shown only after all checks pass; the outer Finally hides it on every path.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand()
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetCheckIn)
                    cmd.CommandText = pr.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' After execution, the output value is read back under the name
                    ' "@AssetCheckinID", which depends on CreateParameter naming the parameter
                    ' with that prefix.
                    cmd.ExecuteNonQuery()

                    'set the return value
                    If cmd.Parameters("@AssetCheckinID").Value Is DBNull.Value Then
                        ' A DBNull output turns into an exception, which the general catch records
                        ' as a failure.
                        Throw New Exception("No value was returned for AssetCheckinID")
                    Else
                        pr.ReturnValue = CType(cmd.Parameters("@AssetCheckinID").Value, Integer?)
                    End If

                    pr.Finalise(UserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    pr.Finalise(UserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    pr.Finalise(UserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs whether the procedure succeeded or failed. It clears this API's cache
                    ' and two related ones, so no Get serves rows loaded before the save.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return pr
            Finally
                'hide hourglass
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
