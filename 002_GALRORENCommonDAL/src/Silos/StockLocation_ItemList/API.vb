' Serves stock-location item lists from an in-memory cache and runs the
' usp_GetStockLocation_ItemList stored procedure only when no cached entry fits the request. Get
' first drops expired entries, then scans what is left, latest expiry first, for an entry that can
' be reused. On a miss it loads a new CacheItem, cuts the rows to the configured maximum and adds
' it to the shared collection. In both cases the result passes through CacheItem.ApplyLinq, so the
' caller gets a new filtered table and not the cached one. APSV callbacks show and hide a busy
' indicator around the work.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_ItemList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' BlockingCollection is used so that concurrent calls to Get can remove and re-add entries.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_ItemList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; no entry or duplicate entries both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
        CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
    End Sub

    ''' <summary>
    ''' Because HasNoAsset is a Boolean, its default of Nothing means False.
    ''' </summary>
    Public Function [Get](Optional HasAsset As Boolean = False,
                        Optional StockLocationStockLocationID As Integer? = Nothing,
                        Optional StockLocationTypeID As Integer? = Nothing,
                        Optional HasNoAsset As Boolean = Nothing,
                        Optional LocationID As Integer? = Nothing) As CacheItem
        Dim GetOperation As New CacheItem(HasAsset, StockLocationStockLocationID, StockLocationTypeID, HasNoAsset, LocationID) With {
            .ProcName = "usp_GetStockLocation_ItemList",
            .RootName = "StockLocation_ItemList",
            .RootDisplayName = "StockLocation_ItemList"
        }
        Dim dalWrapper As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try
            If Not CacheItemList Is Nothing Then
                ' The loop bound is read once, so each entry is taken once and put back only if it
                ' has not expired. For example, three entries with one expired leave two.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso Date.Compare(item.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(item)
                Next
                '   Assign most recent item matching criteria
                For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                    ' An entry that hit the row cap holds a cut-down table, so it is reused only
                    ' when all five filters match exactly; a looser match could miss rows past the
                    ' cap.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.HasAsset, HasAsset) OrElse
                           Not GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) OrElse
                           Not GeneralHelpers.ExactMatch(item.StockLocationTypeID, StockLocationTypeID) OrElse
                           Not GeneralHelpers.ExactMatch(item.HasNoAsset, HasNoAsset) OrElse
                           Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                            Continue For
                        End If
                        GetOperation = item
                        Exit For
                    End If

                    ' An uncapped entry loaded with HasAsset False holds every row, so it can
                    ' serve either value because ApplyLinq filters again. An entry loaded with
                    ' True serves only True.
                    If item.HasAsset AndAlso item.HasAsset <> HasAsset Then
                        Continue For
                    End If

                    ' An entry with no ID filter holds rows for every ID and can serve any
                    ' requested value. An entry with a set filter needs the same value.
                    If item.StockLocationStockLocationID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) Then
                        Continue For
                    End If

                    If item.StockLocationTypeID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.StockLocationTypeID, StockLocationTypeID) Then
                        Continue For
                    End If

                    If item.HasNoAsset AndAlso item.HasNoAsset <> HasNoAsset Then
                        Continue For
                    End If

                    ' LocationID must always match exactly, because ApplyLinq does not filter on
                    ' it.
                    If Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                        Continue For
                    End If
                    '   All matching criteria met or not needed: Use this item
                    GetOperation = item
                    Exit For
                Next

            End If
            '   Check if successful match was made
            If GetOperation.MasterData Is Nothing Then
                '   Data not yet loaded...
                '   Execute datalayer
                GetOperation.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap are looked up for this procedure from APSV.DataLayer
                ' on each miss.
                GetOperation.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_ItemList)
                GetOperation.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_ItemList)
                GetOperation.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_ItemList)
                Dim con As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                '   Assign action number to this instance...
                Dim actionNo As Long = Date.Now.Ticks
                '   Assign params to Operation instance so they are externally viewable
                GetOperation.Parameters = GetOperation.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(con.ConnectionError)
                    End If
                    '   Define SQL command
                    cmd = New SqlCommand With {
                        .Connection = con.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = GetOperation.QueryTimeout,
                        .CommandText = GetOperation.ProcName
                    }
                    cmd.Parameters.AddRange(GetOperation.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Example: with MaxRows 500 and 520 rows returned, IsMaxRows is set and only
                    ' the first 500 rows are kept.
                    If dt.Rows.Count > GetOperation.MaxRows Then
                        GetOperation.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(GetOperation.MaxRows).CopyToDataTable
                    End If
                    GetOperation.MasterData = dt
                    ' The entry is cached only after the fill succeeds, so a failed load leaves
                    ' nothing behind for later calls to reuse.
                    CacheItemList.Add(GetOperation)
                    GetOperation.Finalise(dalWrapper, actionNo)
                Catch sqlex As SqlException
                    GetOperation.Finalise(dalWrapper, actionNo, , , sqlex)
                Catch ex As Exception
                    GetOperation.Finalise(dalWrapper, actionNo, , ex)
                Finally
                    ' The connection is closed and the adapter disposed whatever the outcome.
                    If con IsNot Nothing Then con.CloseConn()
                    con.Dispose()
                    da.Dispose()
                End Try
                ' A failed load returns the unfiltered operation and skips both the max-rows
                ' handler and ApplyLinq.
                If Not GetOperation.Success Then
                    Return GetOperation
                End If
            End If
            ' The handler runs for capped entries that came from the cache as well as for fresh
            ' loads.
            If GetOperation.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(GetOperation)
            ' LocationID is not passed; the exact match above and the procedure parameter already
            ' apply it.
            Return GetOperation.ApplyLinq(HasAsset, StockLocationStockLocationID, StockLocationTypeID, HasNoAsset)
        Finally
            ' Runs on every exit, including the early return and exceptions, even though the
            ' indicator is shown only on a cache miss.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
