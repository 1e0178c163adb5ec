' Reads the load-type rows through the stored procedure usp_GetLoadType and keeps each resulting
' DataTable in an in-memory list owned by the API instance. API.Get first drops expired entries
' from CacheItemList and then reuses the entry with the latest ExpiryDateTime. Only when no entry
' is left does it open a connection with the credentials given to the constructor, fill a
' DataTable, cap it at MaxRows and add the new item to the list. Errors raised while querying are
' passed to the item's Finalise rather than thrown, and the caller checks Success on the returned
' item. The procedure takes no parameters, so every cached entry answers the same query.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.LoadType


Public Module Fields
    ''' <summary>
    ''' Column-name strings for the load-type result table.
    ''' </summary>
    Public LOADTYPEID As String = "LOADTYPEID"
    Public LOADTYPENAME As String = "LOADTYPENAME"
    Public ISCOLLECTION As String = "ISCOLLECTION"
End Module


Public Class CacheExpiry
End Class


Public Class CacheItem

    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Define the SQL Parameters expected by the SP.  These Parameters will be used when executing the SP call.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Always an empty list, so usp_GetLoadType is called with no arguments.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter)
        End Get
    End Property

    ''' <summary>
    ''' Define the Linq Parameters that will be applied to the Master DataTable.  These Parameters cannot be supplied by the SP, as its really a combination of Parameters that may be required to 
    ''' filter the Master DataTable, after it has been retrieved from cache.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Starts from a copy of SQLParameters, so here it is empty as well.
            Dim _LinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property


End Class


#Region " API "

Public Class API


    ''' <summary>
    ''' Set once by the constructor and read only when Get opens a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Holds every cached result for this instance; Get removes expired entries from it and appends
    ''' freshly loaded ones.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "LoadType"

    ''' <summary>
    ''' True only when exactly one cached entry carries this id; no match or duplicate matches both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get]() As CacheItem

        Dim result As CacheItem = New CacheItem
        result.ProcName = "usp_GetLoadType"
        result.RootName = "LoadType"
        result.RootDisplayName = "LoadType"

        Dim Cacheing_ErrorMessage As String = Nothing

        ' Stamped on every call, whether or not the cache is hit.
        APSV.LastActivityDateTime = Date.Now
        Try

            '#### remove all the expired items from the list
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once and
                ' put back only if it expires after now; an item whose ExpiryDateTime is at or
                ' before now is dropped.
                Dim _item As CacheItem = Nothing
                If CacheItemList.TryTake(_item) AndAlso _item.ExpiryDateTime > Date.Now Then CacheItemList.Add(_item)
            Next

            '#### try to find a match from the remaining cached items
            Dim potentialItems = From item In CacheItemList Order By item.ExpiryDateTime Descending
            ' Ordering is by ExpiryDateTime descending, so the first entry is the longest-lived
            ' one; with an empty list, result stays the new item built above and the MasterData
            ' check below triggers a query.
            For Each potentialItem In potentialItems
                result = potentialItem
                Exit For
            Next


            '#### no cached item exists, so get from the DB
            If result.MasterData Is Nothing Then

                ' Current-time ticks become the id that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up per procedure from the enum
                ' value.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLoadType)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLoadType)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLoadType)

                Dim dao As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim sqlCMD As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim executionID As Long = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open raises an exception carrying ConnectionError, which the
                    ' general handler below passes to Finalise.
                    If Not dao.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dao.ConnectionError)

                    sqlCMD = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dao.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    sqlCMD.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDA.SelectCommand = sqlCMD
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads the rows; EndLoadData turns them back on.
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    '#### Handle MaxRows
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        ' Keeps only the first MaxRows rows: with 1200 rows returned and MaxRows
                        ' 1000, rows 1 to 1000 remain and IsMaxRows is True. A MaxRows of 0 with
                        ' any rows returned gives an empty sequence, and CopyToDataTable throws on
                        ' that.
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' Added to the cache only after the fill succeeds, so a failed query leaves no
                    ' entry behind.
                    CacheItemList.Add(result)

                    '#### Finalise
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, Nothing, False)

                Catch ex_sql As Microsoft.Data.SqlClient.SqlException
                    ' SqlException and other exceptions go into different Finalise arguments;
                    ' neither is rethrown.
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, ex_sql, False)
                Catch ex As Exception
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whatever the outcome, releasing the connection and the adapter.
                    If dao IsNot Nothing Then dao.CloseConn()
                    dao.Dispose()
                    sqlDA.Dispose()
                End Try

                ' A failed result returns before the MaxRows callback; the outer Finally still
                ' runs.
                If result.Success = False Then Return result
            End If


            ' Also fires on cache hits, because IsMaxRows stays set on the cached item.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Runs on every exit, including cache hits where the show callback was never invoked.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

#End Region


End Namespace
