' Reads, saves and deletes DispatchOrderFile data through three stored procedures. Get is
' read-through: it purges expired entries from the instance's list, reuses the matching entry with
' the latest expiry, and otherwise loads, caps and caches a fresh DataTable. Save and Delete
' bypass that list. Each runs its procedure with a per-procedure timeout, records the outcome in a
' ProcResult through Finalise, and calls a CacheExpiry routine in its Finally block. Get, Save and
' Delete each stamp APSV.LastActivityDateTime and invoke the hourglass callbacks when they are
' set.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderFile

Public Class API
    'NOTE should be internal so cannot use outside of this project and this ensures that we must referr via DAL which performs additional layers if functionality such as overridable etc
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrderFile"

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Counts entries whose CacheItemID equals id and answers True only for exactly one; an id
    ''' shared by two entries reads as absent.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where( _
                Function(item As CacheItem)
                    Return item.CacheItemID = id
                End Function).Count = 1)
        End Get
    End Property

    Public Function [Get](Optional ByVal DispatchOrderID As Integer? = Nothing) As CacheItem
        Dim ci As CacheItem = New CacheItem(DispatchOrderID)
        ci.ProcName = "usp_GetDispatchOrderFile"
        ci.RootName = "DispatchOrderFile"
        ci.RootDisplayName = "DispatchOrderFile"
        Dim connectionError As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Each of the Count items present at loop start is taken once and put back only while
            ' unexpired; if TryTake fails, item stays Nothing and AndAlso skips the expiry test.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Newest expiry is tried first; the first entry that ExactMatch pairs with the
            ' requested DispatchOrderID is reused, capped or not.
            For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If CacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(CacheItem.DispatchOrderID, DispatchOrderID) Then
                        Continue For
                    End If
                    ci = CacheItem
                    Exit For
                End If
                If GeneralHelpers.ExactMatch(CacheItem.DispatchOrderID, DispatchOrderID) Then
                    ci = CacheItem
                    Exit For
                End If
            Next

            ' A reused entry always has MasterData, because entries are added to the list only
            ' after it is set.
            If ci.MasterData Is Nothing Then
                ' This tick value is the key CacheExists checks.
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up for this procedure from
                ' APSV.DataLayer before the load.
                ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Common.DAL.Constants.Enums.DBProcData.usp_GetDispatchOrderFile)
                ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Common.DAL.Constants.Enums.DBProcData.usp_GetDispatchOrderFile)
                ci.MaxRows = APSV.DataLayer.GetMaxRows(Common.DAL.Constants.Enums.DBProcData.usp_GetDispatchOrderFile)

                Dim DALConnection As New Framework.Connection
                Dim DALCommand As SqlClient.SqlCommand
                Dim DALDataAdapter As New SqlClient.SqlDataAdapter
                Dim MasterData As New DataTable
                Dim StartTime As Long = Date.Now.Ticks

                ci.Parameters = ci.SQLParameters

                Try
                    If APSV.ShowDALHourGlass IsNot Nothing Then
                        APSV.ShowDALHourGlass.Invoke()
                    End If

                    ' A failed open becomes an exception carrying the connection's error text, so
                    ' it reaches Finalise through the general catch.
                    If Not DALConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DALConnection.ConnectionError)
                    End If

                    DALCommand = New SqlClient.SqlCommand
                    DALCommand.Connection = DALConnection.Conn
                    DALCommand.CommandType = CommandType.StoredProcedure
                    DALCommand.CommandTimeout = ci.QueryTimeout
                    DALCommand.CommandText = ci.ProcName

                    DALCommand.Parameters.AddRange(ci.SQLParameters.ToArray)

                    DALDataAdapter.SelectCommand = DALCommand

                    MasterData.BeginLoadData()
                    DALDataAdapter.Fill(MasterData)
                    MasterData.EndLoadData()

                    ' For example, MaxRows 200 and 250 returned rows give IsMaxRows True and a
                    ' 200-row table.
                    If MasterData.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        MasterData = MasterData.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If

                    ci.MasterData = MasterData

                    ' The Add comes after the load and the cap, so only successful loads are
                    ' cached.
                    Me.CacheItemList.Add(ci)

                    ci.Finalise(connectionError, StartTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ci.Finalise(connectionError, StartTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(connectionError, StartTime, Nothing, ex, Nothing, False)
                Finally
                    If DALConnection IsNot Nothing Then
                        DALConnection.CloseConn()
                    End If
                    DALConnection.Dispose()
                    DALDataAdapter.Dispose()
                End Try
                'NOTE APSV.HideDALHourGlass explicitly called at end of procedure as required to be earlier upon successful load to allow user processing of result before screen is refreshed with data

                If Not ci.Success Then
                    ' A failure returns early, before the max-rows handler runs.
                    Return ci
                End If
            End If

            If ci.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If

            Return ci

        Finally
            ' Hides the hourglass on every exit path of Get, cache hits included.
            If APSV.HideDALHourGlass IsNot Nothing Then
                APSV.HideDALHourGlass.Invoke()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveDispatchOrderFile and returns a ProcResult whose ReturnValue is the
    ''' DispatchOrderFileID the procedure leaves in its InputOutput parameter.
    ''' </summary>
    Public Function Save( _
        ByVal DispatchOrderFileID As Integer?,
        ByVal DispatchOrderID As Integer?,
        ByVal FileRefID As Integer?
        ) As GALROREN.Common.DAL.Framework.ProcResult

        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim connectionError As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            ' InputOutput, so the id the procedure sets can be read back after execution.
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderFileID", SqlDbType.Int, ParameterDirection.InputOutput, DispatchOrderFileID))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))

            Dim CacheResult As New Framework.ProcResult
            CacheResult.ProcName = "usp_SaveDispatchOrderFile"
            CacheResult.RootName = "DispatchOrderFile"
            CacheResult.Parameters = Parameters
            CacheResult.ProcType = Common.DAL.Constants.Enums.ProcType.SAVE

            If APSV.ShowDALHourGlass IsNot Nothing Then
                APSV.ShowDALHourGlass.Invoke()
            End If

            Dim DALConnection As New Framework.Connection
            Dim DALCommand As SqlClient.SqlCommand
            Dim StartTime As Long = Date.Now.Ticks

            Try

                If Not DALConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(DALConnection.ConnectionError)
                End If

                DALCommand = New SqlClient.SqlCommand
                DALCommand.Connection = DALConnection.Conn
                DALCommand.CommandType = CommandType.StoredProcedure
                ' The timeout comes from the save procedure's own settings, since there is no
                ' cache item here.
                DALCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Common.DAL.Constants.Enums.DBProcData.usp_SaveDispatchOrderFile)
                DALCommand.CommandText = CacheResult.ProcName

                DALCommand.Parameters.AddRange(Parameters.ToArray)

                DALCommand.ExecuteNonQuery()

                ' A DBNull output counts as failure: the exception thrown here is caught below and
                ' passed to Finalise, so ReturnValue stays unset.
                If DALCommand.Parameters("@DispatchOrderFileID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for DispatchOrderFileID")
                Else
                    CacheResult.ReturnValue = DALCommand.Parameters("@DispatchOrderFileID").Value
                    CacheResult.Finalise(connectionError, StartTime, Nothing, Nothing, Nothing, False)
                End If

            Catch ex As SqlClient.SqlException
                ' A SqlException goes to the fifth Finalise argument, and anything else goes to
                ' the fourth.
                CacheResult.Finalise(connectionError, StartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                CacheResult.Finalise(connectionError, StartTime, Nothing, ex, Nothing, False)
            Finally
                ' Called on success and failure alike, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                If DALConnection IsNot Nothing Then
                    DALConnection.CloseConn()
                End If
                DALConnection.Dispose()
            End Try

            ' Errors inside the inner Try are already recorded in CacheResult. Anything thrown
            ' earlier, such as while building parameters, escapes to the caller after the outer
            ' Finally hides the hourglass.
            Return CacheResult

        Finally

            If APSV.HideDALHourGlass IsNot Nothing Then
                APSV.HideDALHourGlass.Invoke()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteDispatchOrderFile for one id and reports the outcome in a ProcResult; unlike
    ''' Save it reads nothing back, so ReturnValue is not set here.
    ''' </summary>
    Public Function Delete( _
        ByVal DispatchOrderFileID As Integer? _
        ) As GALROREN.Common.DAL.Framework.ProcResult

        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim connectionError As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderFileID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderFileID))

            Dim CacheResult As New Framework.ProcResult
            CacheResult.ProcName = "usp_DeleteDispatchOrderFile"
            CacheResult.RootName = "DispatchOrderFile"
            CacheResult.Parameters = Parameters
            CacheResult.ProcType = Common.DAL.Constants.Enums.ProcType.DELETE

            If APSV.ShowDALHourGlass IsNot Nothing Then
                APSV.ShowDALHourGlass.Invoke()
            End If

            Dim DALConnection As New Framework.Connection
            Dim DALCommand As SqlClient.SqlCommand
            Dim StartTime As Long = Date.Now.Ticks

            Try

                If Not DALConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(DALConnection.ConnectionError)
                End If

                DALCommand = New SqlClient.SqlCommand
                DALCommand.Connection = DALConnection.Conn
                DALCommand.CommandType = CommandType.StoredProcedure
                DALCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Common.DAL.Constants.Enums.DBProcData.usp_DeleteDispatchOrderFile)
                DALCommand.CommandText = CacheResult.ProcName

                DALCommand.Parameters.AddRange(Parameters.ToArray)

                ' Success means only that the call did not throw; the affected row count is
                ' ignored, so an id that matches no row still finalises as a normal result.
                DALCommand.ExecuteNonQuery()

                CacheResult.Finalise(connectionError, StartTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                CacheResult.Finalise(connectionError, StartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                CacheResult.Finalise(connectionError, StartTime, Nothing, ex, Nothing, False)
            Finally
                ' Runs whether the delete succeeded or failed, before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If DALConnection IsNot Nothing Then
                    DALConnection.CloseConn()
                End If
                DALConnection.Dispose()
            End Try

            Return CacheResult

        Finally

            ' Hides the hourglass even when building the parameters threw before any database
            ' work.
            If APSV.HideDALHourGlass IsNot Nothing Then
                APSV.HideDALHourGlass.Invoke()
            End If

        End Try

    End Function

End Class

End Namespace
