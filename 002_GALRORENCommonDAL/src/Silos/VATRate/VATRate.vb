' Reads VAT rates through a stored procedure, keeping an expiring in-memory cache keyed by VAT
' type, and saves or deletes single rates through two other procedures. Get first drops expired
' entries from CacheItemList, then reuses a cached item whose VATTypeID matches. Only on a miss
' does it open a connection, fill a DataTable, cap it at the configured row limit and add the item
' to the list. Save and Delete always run their procedure and then, in their Finally blocks, clear
' the whole cache through CacheExpiry so the next Get reloads. Get, Save and Delete each stamp
' APSV.LastActivityDateTime and invoke the hide-hourglass callback on every exit path.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.VATRate
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Properties"
        ''' <summary>
        ''' Shared by Get's expiry pass, cache lookup and insert, and cleared by CacheExpiry; a
        ''' BlockingCollection created without a backing collection is FIFO, which the expiry
        ''' rotation relies on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "VATRate"
#End Region

#Region "Methods"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; no match or a duplicate ID
                ' both give False.
                Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional VATTypeID? As Integer = Nothing) As CacheItem

            ' Starts as an empty item carrying the requested filter; its MasterData stays Nothing
            ' unless a cached item replaces it, and that Nothing is what triggers a database load
            ' below.
            Dim result As New CacheItem(VATTypeID)
            result.ProcName = "usp_GetVATRate"
            result.RootName = "VATRate"
            result.RootDisplayName = "VATRate"
            Dim errLocation As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            ' The outer Try exists so the hide-hourglass callback runs on every exit, including
            ' cache hits where the show callback was never invoked and the early return after a
            ' failed load.
            Try

                'expire cacheitems that have passed their expiry date
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredCacheItem As CacheItem = Nothing
                    ' Each pass takes the front item and re-adds it at the back only if it has not
                    ' yet expired, and the loop bound is read once, so each item is visited once.
                    ' For example, with three items of which one has expired, three passes leave
                    ' two items.
                    If CacheItemList.TryTake(expiredCacheItem) AndAlso expiredCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredCacheItem)
                Next

                'Look for a non-expired cacheItem in the cache 
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    'IsMaxRows flag means item has too many rows, and only a partial rowset has been saved
                    If cachedItem.IsMaxRows = True Then
                        ' Both branches reuse the first item, taken in latest-expiry-first order,
                        ' whose VATTypeID matches the requested one by GeneralHelpers.ExactMatch,
                        ' whether or not it holds a truncated rowset.
                        If GeneralHelpers.ExactMatch(cachedItem.VATTypeID, VATTypeID) Then

                            result = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.VATTypeID, VATTypeID) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next

                'get fresh data if required
                If result.MasterData Is Nothing Then
                    'assign unique ticks for this cache item
                    result.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap are looked up from APSV.DataLayer by the
                    ' procedure's enum value and stored on the item before the query uses them.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_GetVATRate)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.DBProcData.usp_GetVATRate)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(DAL.Constants.Enums.DBProcData.usp_GetVATRate)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks
                    'refresh the input params in case they are outdated
                    result.Parameters = result.SQLParameters

                    Try
                        'show hourglass
                        APSV.ShowDALHourGlass?.Invoke()

                        ' OpenConn signals failure by returning False; its ConnectionError text is
                        ' raised as an exception so the general Catch below records it through
                        ' Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = result.QueryTimeout
                        cmd.CommandText = result.ProcName

                        'add all input params
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        'check that number of rows returned does not exceed maximum number configured
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            ' With MaxRows set to 500 and 620 rows returned, the item is flagged
                            ' IsMaxRows and only the first 500 rows are kept.
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' The item joins the cache only after a successful fill and any
                        ' truncation, so a load that throws is never cached.
                        CacheItemList.Add(result)

                        result.Finalise(errLocation, start)

                    Catch ex As SqlException
                        ' SqlException is caught ahead of the general handler because the first
                        ' matching Catch wins; reversing them would route SQL errors through the
                        ' general branch.
                        result.Finalise(errLocation, start, sqlException:=ex)
                    Catch ex As Exception
                        result.Finalise(errLocation, start, exception:=ex)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed load returns here, so the max-rows callback is not raised for it.
                    If result.Success = False Then Return result
                End If

                ' Raised for cached and fresh items alike, so each hit on a truncated rowset
                ' notifies again.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_SaveVATRate on every call and returns a ProcResult whose ReturnValue is what
        ''' the procedure left in the VATRateID parameter.
        ''' </summary>
        Public Function Save(FromDate? As Date, VATRate? As Decimal, VATRateID? As Integer, VATTypeID? As Integer) As ProcResult

            Dim ProcParameters As New List(Of SqlParameter)
            Dim errLocation As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ProcParameters.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
                ProcParameters.Add(ParameterHelper.CreateParameter("VATRate", SqlDbType.Decimal, ParameterDirection.Input, VATRate))
                ' InputOutput lets the caller's ID go in and the procedure's value come back out;
                ' it is read back below as "@VATRateID".
                ProcParameters.Add(ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.InputOutput, VATRateID))
                ProcParameters.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))

                Dim result As New ProcResult
                result.ProcName = "usp_SaveVATRate"
                result.RootName = "VATRate"
                result.Parameters = ProcParameters
                result.ProcType = DAL.Constants.Enums.ProcType.SAVE

                'show hourglass
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim start As Long = Date.Now.Ticks

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per call and not stored on the result.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_SaveVATRate)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(ProcParameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A missing output value is turned into an exception, so it reaches the
                    ' general Catch and Finalise like any other failure.
                    If cmd.Parameters("@VATRateID").Value Is DBNull.Value Then Throw New Exception("No value was returned for VATRateID")

                    result.ReturnValue = cmd.Parameters("@VATRateID").Value

                    result.Finalise(errLocation, start)

                Catch ex As SqlException
                    result.Finalise(errLocation, start, sqlException:=ex)
                Catch ex As Exception
                    result.Finalise(errLocation, start, exception:=ex)
                Finally
                    'expire any cache that is related to the tables that have been updated
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The cache clearing above sits in Finally, so the VAT rate cache is emptied
                    ' whether or not the save succeeded; the connection is then closed and
                    ' disposed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_DeleteVATRate for one VATRateID; unlike Save it reads nothing back, and the
        ''' outcome is only what Finalise records.
        ''' </summary>
        Public Function Delete(VATRateID? As Integer) As ProcResult

            Dim ProcParameters As New List(Of SqlParameter)
            Dim errLocation As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try
                ' Input only, because the delete returns no value through this parameter.
                ProcParameters.Add(ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.Input, VATRateID))

                Dim result As New ProcResult
                result.ProcName = "usp_DeleteVATRate"
                result.RootName = "VATRate"
                result.Parameters = ProcParameters
                result.ProcType = DAL.Constants.Enums.ProcType.DELETE

                'show hourglass
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim start As Long = Date.Now.Ticks

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_DeleteVATRate)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(ProcParameters.ToArray)
                    cmd.ExecuteNonQuery()

                    result.Finalise(errLocation, start)

                Catch ex As SqlException
                    result.Finalise(errLocation, start, sqlException:=ex)
                Catch ex As Exception
                    result.Finalise(errLocation, start, exception:=ex)
                Finally
                    'expire any cache that is related to the tables that have been updated
                    CacheExpiry.ExpireDeleteRelatedCache()
                    ' As in Save, the cache clearing just above runs whether or not the delete
                    ' succeeded.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Both methods empty the whole list held by APSV.DataLayer.VATRate, every VAT type alike,
    ''' rather than any other API instance's list.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.VATRate.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.VATRate.CacheItemList.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' A cache entry for one VATTypeID filter, reused by Get when a later request matches that
    ''' filter.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Sub New()
        End Sub

        Public Sub New(VATTypeID As Integer?)
            Me.VATTypeID = VATTypeID
        End Sub

        Public Property VATTypeID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, holding one input parameter for VATTypeID, so Get can
        ''' call it both for result.Parameters and for the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Currently yields the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                'add any parameters that are not sent to SQL
                Return result
            End Get
        End Property
    End Class
End Namespace
