' Reads, saves and deletes manufacturer records through stored procedures, keeping read results in
' an in-memory cache. Get first drops expired cache entries and reuses the entry with the latest
' expiry; only on a miss does it query the database, trim the rows to the row limit and add the
' result to the cache. Save and Delete each open a new connection with the shared credentials, run
' one procedure and record the outcome on a ProcResult through Finalise. Every call stamps
' APSV.LastActivityDateTime and hides the hourglass callback in an outer Finally, so it is hidden
' even when an exception escapes.
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data

Namespace Silos.Manufacturer
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache Code"
    ''' <summary>
    ''' Cached read results. Get re-adds unexpired items, so the collection holds only results built
    ''' by earlier Get calls on this instance.
    ''' </summary>
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Manufacturer"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id; zero matches or duplicate ids
            ' both give False.
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "DB Calls"
    ''' <summary>
    ''' Returns cached data when any unexpired entry exists, otherwise loads fresh data. Failures
    ''' are not thrown: they are reported through the returned item after Finalise.
    ''' </summary>
    Public Function [Get]() As CacheItem
        Dim result As New CacheItem

        result.ProcName = "usp_GetManufacturer"
        result.RootName = "Manufacturer"
        result.RootDisplayName = "Manufacturer"
        Dim uspErrorMessage As String = vbNullString

        APSV.LastActivityDateTime = Date.Now

        Try

            ' Purges expired entries by taking each of the items present at the start and putting
            ' back only those whose expiry is still in the future. For example, with three items
            ' and one expired, three takes leave two items. The count is read once, so re-added
            ' items are not examined twice.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Picks the entry with the latest expiry, if any; with an empty cache, result stays
            ' the freshly created item and its MasterData stays Nothing.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                result = item
                Exit For
            Next

            ' A missing MasterData is the cache-miss signal that triggers a database read.
            If result.MasterData Is Nothing Then

                ' Uses the current tick count as a unique-enough id, which CacheExists later
                ' matches against.
                result.CacheItemID = System.DateTime.Now.Ticks
                ' Timeout, cache lifetime and row limit all come from the data layer's
                ' per-procedure settings for usp_GetManufacturer.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufacturer)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufacturer)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufacturer)
                '---------------------------------------------------------------------
                Dim oConn As New Connection
                Dim oCmd As SqlCommand
                Dim oDataAdapter As New SqlDataAdapter
                Dim oDataTable As New DataTable
                ' Start time handed to Finalise alongside the outcome.
                Dim startTicks As Long = Date.Now.Ticks
                '---------------------------------------------------------------------
                result.Parameters = result.SQLParameters
                Try
                    ' The hourglass is shown only on a cache miss, but the outer Finally hides it
                    ' on every call.
                    If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()


                    ' A failed open becomes an exception so it flows into the same Catch and
                    ' Finalise path as query errors.
                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConn.ConnectionError)
                    Else
                        oCmd = New SqlCommand
                        With oCmd
                            .Connection = oConn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = result.QueryTimeout
                            .CommandText = result.ProcName
                            .Parameters.AddRange(result.SQLParameters.ToArray)
                        End With

                        oDataAdapter.SelectCommand = oCmd
                        ' Suspends notifications and constraint checks while Fill loads rows, then
                        ' EndLoadData restores them.
                        oDataTable.BeginLoadData()
                        oDataAdapter.Fill(oDataTable)
                        oDataTable.EndLoadData()

                        ' If MaxRows is Nothing, the nullable comparison is not True, so no
                        ' trimming happens. With MaxRows 500 and 620 rows returned, IsMaxRows is
                        ' set and only the first 500 rows are kept.
                        If oDataTable.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            oDataTable = oDataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
                        End If

                        result.MasterData = oDataTable

                        ' The item is cached before Finalise runs, so the cached object is the
                        ' same instance that Finalise then updates.
                        CacheItemList.Add(result)

                        result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
                    End If
                Catch e As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, letting
                    ' Finalise tell them apart.
                    result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, e, False)
                Catch e As Exception
                    result.Finalise(uspErrorMessage, startTicks, Nothing, e, Nothing, False)
                Finally
                    If oConn IsNot Nothing Then oConn.CloseConn()
                    oConn.Dispose()
                    oDataAdapter.Dispose()
                End Try

                ' A failed load skips the max-rows handler and returns at once. The outer Finally
                ' still hides the hourglass.
                If Not result.Success Then
                    Return result
                End If
            End If

            ' Lets the host react when results were truncated, whether the item came from the
            ' cache or from a fresh read.
            If result.IsMaxRows Then
                If APSV.HandleDALIsMaxRows IsNot Nothing Then APSV.HandleDALIsMaxRows.Invoke(result)
            End If

        Finally
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Inserts or updates a manufacturer and returns the ID the procedure writes back in
    ''' ReturnValue. Errors are captured in the result rather than thrown.
    ''' </summary>
    Public Function [Save](ManufacturerID As Integer?, ManufacturerName As String, ManufacturerText As String, ManufacturerClientID As Integer?, ManufacturerClientFromDate As Date?) As ProcResult
        Dim uspParameters As New List(Of SqlParameter)
        Dim uspErrorMessage As String = vbNullString

        APSV.LastActivityDateTime = Date.Now

        Try
            ' ManufacturerID is InputOutput so the procedure can return the ID, for example a
            ' newly assigned one when Nothing is passed in.
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.InputOutput, ManufacturerID))
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerName", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerName))
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerText", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerText))
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerClientID", SqlDbType.Int, ParameterDirection.Input, ManufacturerClientID))
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerClientFromDate", SqlDbType.Date, ParameterDirection.Input, ManufacturerClientFromDate))

            Dim result As New ProcResult With {.ProcName = "usp_SaveManufacturer",
                .RootName = "Manufacturer",
                .Parameters = uspParameters, .ProcType = ProcType.SAVE}

            If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

            Dim oConn As New Connection
            Dim oCmd As SqlCommand
            Dim startTicks As Long = System.DateTime.Now.Ticks
            Try

                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                Else
                    oCmd = New SqlCommand
                    With oCmd
                        .Connection = oConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveManufacturer)
                        .CommandText = result.ProcName
                        .Parameters.AddRange(uspParameters.ToArray)
                    End With

                    ' The procedure returns no rows; only the output parameter is read afterwards.
                    oCmd.ExecuteNonQuery()

                    ' A missing output ID is treated as a failure, which the general Catch records
                    ' through Finalise.
                    If oCmd.Parameters("@ManufacturerID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ManufacturerID")
                    result.ReturnValue = CType(oCmd.Parameters("@ManufacturerID").Value, Integer?)

                    ' Outside web mode, a web cache expiry entry is saved with a fixed argument
                    ' after a successful save.
                    If APSV.IsWeb = False Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(16185)
                    End If

                    result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
                End If
            Catch e As SqlException
                result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, e, False)
            Catch e As Exception
                result.Finalise(uspErrorMessage, startTicks, Nothing, e, Nothing, False)
            Finally
                ' Related caches are expired in Finally, so this runs even when the save fails.
                CacheExpiry.ExpireSaveRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()
                oConn.Dispose()
            End Try

            Return result
        Finally
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try
    End Function


    ''' <summary>
    ''' Deletes a manufacturer by ID, following the same connection, Finalise and cache-expiry
    ''' pattern as Save but reading no output value.
    ''' </summary>
    Public Function Delete(ManufacturerID As Integer?) As ProcResult
        Dim uspParameters As New List(Of SqlParameter)
        Dim uspErrorMessage As String = vbNullString

        APSV.LastActivityDateTime = Date.Now

        Try
            ' A plain input parameter, unlike Save, since nothing is read back.
            uspParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))

            Dim result As New ProcResult With {.ProcName = "usp_DeleteManufacturer",
                .RootName = "Manufacturer",
                .Parameters = uspParameters, .ProcType = ProcType.DELETE}

            If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

            Dim oConn As New Connection
            Dim oCmd As SqlCommand
            Dim startTicks As Long = System.DateTime.Now.Ticks
            Try

                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                Else
                    oCmd = New SqlCommand
                    With oCmd
                        .Connection = oConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteManufacturer)
                        .CommandText = result.ProcName
                        .Parameters.AddRange(uspParameters.ToArray)
                    End With

                    oCmd.ExecuteNonQuery()

                    ' Outside web mode, a web cache expiry entry is saved with its own fixed
                    ' argument after a successful delete.
                    If APSV.IsWeb = False Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(16173)
                    End If

                    result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
                End If
            Catch e As SqlException
                result.Finalise(uspErrorMessage, startTicks, Nothing, Nothing, e, False)
            Catch e As Exception
                result.Finalise(uspErrorMessage, startTicks, Nothing, e, Nothing, False)
            Finally
                ' Delete-related caches are expired whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()
                oConn.Dispose()
            End Try

            Return result
        Finally
            ' Runs after the inner Finally and the Return expression, so the hourglass is hidden
            ' after the connection is closed.
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try
    End Function

#End Region
End Class
End Namespace
