' Fetches the local date and time through usp_System_GetLocalDateTime and caches the returned
' DataTable in a list held by each API instance. API.Get first evicts expired entries from
' CacheItemList and returns the surviving entry with the furthest ExpiryDateTime. On a miss it
' opens a connection with the constructor's credentials, runs the procedure with no arguments,
' trims the table to MaxRows and stores the item. Exceptions raised during the query are handed to
' Finalise instead of propagating, so callers test Success on the result. Because the cached table
' is returned as is, repeat calls see the value read when the entry was loaded until it expires.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.LocalDateTime


Public Module Fields
    ''' <summary>
    ''' Column-name string for the single result column.
    ''' </summary>
    Public LOCALDATETIME As String = "LOCALDATETIME"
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
            ' No arguments are sent to usp_System_GetLocalDateTime, so the list is always empty.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter)
        End Get
    End Property

    ''' <summary>
    ''' Define the Linq Parameters that will be applied to the Master DataTable.  These Parameters cannot be supplied by the SP, as its really a combination of Parameters that may be required to 
    ''' filter the Master DataTable, after it has been retrieved from cache.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Copies SQLParameters, which leaves this list empty too.
            Dim _LinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property


End Class


#Region " API "

Public Class API


    ''' <summary>
    ''' Assigned once in the constructor; used only to open the connection during Get.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Cache for this instance; each Get evicts expired items from it and appends a new item after
    ''' a successful load.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "LocalDateTime"

    ''' <summary>
    ''' Gives True only for exactly one entry with this id; none or two or more give False.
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
        result.ProcName = "usp_System_GetLocalDateTime"
        result.RootName = "LocalDateTime"
        result.RootDisplayName = "LocalDateTime"

        Dim Cacheing_ErrorMessage As String = Nothing

        ' Updated on every call, cache hit or miss.
        APSV.LastActivityDateTime = Date.Now
        Try

            '#### remove all the expired items from the list
            For i As Integer = 1 To CacheItemList.Count
                Dim _item As CacheItem = Nothing
                ' The upper bound is fixed when the loop starts, so each existing item is taken
                ' once; only items expiring after now are re-added, the rest are discarded.
                If CacheItemList.TryTake(_item) AndAlso _item.ExpiryDateTime > Date.Now Then CacheItemList.Add(_item)
            Next

            '#### try to find a match from the remaining cached items
            Dim potentialItems = From item In CacheItemList Order By item.ExpiryDateTime Descending
            ' Sorted by ExpiryDateTime descending, so the first entry lives longest; if the list
            ' is empty, result remains the fresh item and MasterData being Nothing forces a
            ' database read.
            For Each potentialItem In potentialItems
                result = potentialItem
                Exit For
            Next


            '#### no cached item exists, so get from the DB
            If result.MasterData Is Nothing Then

                ' The tick count of now serves as the id later checked by CacheExists.
                result.CacheItemID = Date.Now.Ticks
                ' Per-procedure settings supply the timeout, cache lifetime and row limit.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetLocalDateTime)

                Dim dao As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim sqlCMD As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim executionID As Long = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    ' An open failure throws with ConnectionError as the message, caught by the
                    ' general handler and given to Finalise.
                    If Not dao.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dao.ConnectionError)

                    sqlCMD = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dao.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    sqlCMD.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDA.SelectCommand = sqlCMD
                    ' Load mode pauses notifications, index maintenance and constraint checks
                    ' during Fill and restores them at EndLoadData.
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    '#### Handle MaxRows
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        ' Only the first MaxRows rows survive: 5 rows with MaxRows 3 keeps rows 1
                        ' to 3 and sets IsMaxRows. With MaxRows 0 and any rows returned, Take
                        ' yields nothing and CopyToDataTable throws on the empty sequence.
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' The item joins the cache only once filling has succeeded, so errors leave
                    ' nothing cached.
                    CacheItemList.Add(result)

                    '#### Finalise
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, Nothing, False)

                Catch ex_sql As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors and all other exceptions fill different Finalise arguments; none
                    ' is rethrown.
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, ex_sql, False)
                Catch ex As Exception
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, ex, Nothing, False)
                Finally
                    ' Always executed, so the connection and adapter are released on success and
                    ' failure alike.
                    If dao IsNot Nothing Then dao.CloseConn()
                    dao.Dispose()
                    sqlDA.Dispose()
                End Try

                ' On failure the result is returned before the MaxRows callback, though the outer
                ' Finally still runs.
                If result.Success = False Then Return result
            End If


            ' Fires for cached items as well, since IsMaxRows is kept on the stored item.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Executes on every return, even cache hits where the show callback was not called.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

#End Region


End Namespace
