' Serves the processing checked-in sales order line list from a stored procedure, keeping results
' in an in-memory cache whose entries expire so that repeat requests can skip the database.
' API.Get first drops expired entries, then looks for a cached item whose stored filters cover the
' request, queries the database only when none is found, and finally narrows the chosen item's
' rows with CacheItem.ApplyLinq. CacheItem carries the filter values, builds the stored procedure
' parameters from them and hands back a filtered copy, so a cached item's MasterData is never
' swapped out by a request. The APSV hourglass and max-rows callbacks bracket and report on each
' call.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ProcessingCheckedInList

Public Class API
    ''' <summary>
    ''' Used for every database open in Get; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by all calls to Get on this instance; Get takes items out and re-adds them, and adds
    ''' each successful database result.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ProcessingCheckedInList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or several matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every filter is optional, and Nothing means that filter is not applied.
    ''' </summary>
    Public Function [Get](Optional DateFrom As Nullable(Of Date) = Nothing,
                                  Optional DateTo As Nullable(Of Date) = Nothing,
                                  Optional AssetModelID As Nullable(Of Integer) = Nothing,
                                  Optional AssetTypeID As Nullable(Of Integer) = Nothing,
                                  Optional ConsignmentClientID As Nullable(Of Integer) = Nothing,
                                  Optional ServiceContractID As Nullable(Of Integer) = Nothing,
                                  Optional ServiceTypeID As Nullable(Of Integer) = Nothing) As CacheItem

        ' Starts as a description of the request; it is replaced by a cached item when one
        ' matches, otherwise it is filled from the database.
        Dim newItem As New CacheItem(DateFrom,
                                DateTo,
                                AssetModelID,
                                AssetTypeID,
                                ConsignmentClientID,
                                ServiceContractID,
                                ServiceTypeID)

        newItem.ProcName = "usp_GetSalesOrderLine_ProcessingCheckedInList"
        newItem.RootName = "SalesOrderLine_ProcessingCheckedInList"
        newItem.RootDisplayName = "SalesOrderLine_ProcessingCheckedInList"

        Dim silo As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            'first remove expired items from the list
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Count is read once, so every item present at the start is taken exactly once and
                ' put back only if it has not expired. For example, three items with one expired
                ' give three takes and two adds.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'next, find an item in the cache that matches the request...if non found, add a new item to query the database
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                ' Candidates are checked latest expiry first, so the first match wins. A truncated
                ' item holds only the first MaxRows rows, so it may serve only an identical
                ' request, because filtering a partial set could miss rows.
                If item.IsMaxRows Then

                    If ExactMatch(item.DateFrom, DateFrom) AndAlso
                        ExactMatch(item.DateTo, DateTo) AndAlso
                        ExactMatch(item.AssetModelID, AssetModelID) AndAlso
                        ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso
                        ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
                        ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso
                        ExactMatch(item.ServiceTypeID, ServiceTypeID) Then

                        newItem = item
                        Exit For

                    End If

                Else
                    ' The dates and consignment client must match exactly, but a cached item with
                    ' no value for one of the other four filters holds every value of it. For
                    ' example, an item stored without AssetModelID can serve a request for model
                    ' 5, which ApplyLinq then filters.
                    If ExactMatch(item.DateFrom, DateFrom) AndAlso
                        ExactMatch(item.DateTo, DateTo) AndAlso
                        (Not item.AssetModelID.HasValue OrElse ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
                        (Not item.AssetTypeID.HasValue OrElse ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
                        ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
                        (Not item.ServiceContractID.HasValue OrElse ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso
                        (Not item.ServiceTypeID.HasValue OrElse ExactMatch(item.ServiceTypeID, ServiceTypeID)) Then

                        newItem = item
                        Exit For

                    End If

                End If

            Next

            ' MasterData is set before an item is added to the cache, so Nothing here means no
            ' cached item matched and newItem is still the fresh request.
            If newItem.MasterData Is Nothing Then

                ' Tick count of the current time serves as the cache item ID.
                newItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are looked up per stored procedure from the data
                ' layer.
                newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckedInList)
                newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckedInList)
                newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckedInList)

                Dim conn As New Framework.Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim masterTable As New DataTable

                ' A second tick value identifies this database activity when Finalise records the
                ' outcome.
                Dim sqlCodeActivityID As Long = Date.Now.Ticks
                newItem.Parameters = newItem.SQLParameters

                Try
                    If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

                    ' A failed open is turned into an exception so that the general Catch records
                    ' it through Finalise.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    command = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = newItem.QueryTimeout,
                        .CommandText = newItem.ProcName
                    }

                    command.Parameters.AddRange(newItem.SQLParameters.ToArray)

                    adapter.SelectCommand = command

                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' while Fill loads the rows.
                    masterTable.BeginLoadData()
                    adapter.Fill(masterTable)
                    masterTable.EndLoadData()

                    Dim rows As Integer = masterTable.Rows.Count

                    ' MaxRows of Nothing means no limit. With MaxRows 1000, a 1500-row result sets
                    ' IsMaxRows and keeps the first 1000 rows; exactly 1000 rows are not flagged.
                    If newItem.MaxRows IsNot Nothing AndAlso rows > newItem.MaxRows Then

                        newItem.IsMaxRows = True
                        masterTable = masterTable.AsEnumerable() _
                        .Take(newItem.MaxRows) _
                        .CopyToDataTable()

                    End If

                    newItem.MasterData = masterTable

                    ' Added only after MasterData is set, so a query that throws is never cached.
                    CacheItemList.Add(newItem)

                    ' Each Catch passes its exception to Finalise instead, and the Success check
                    ' below relies on that outcome.
                    newItem.Finalise(silo, sqlCodeActivityID)

                Catch oEX As SqlException

                    newItem.Finalise(silo, sqlCodeActivityID, SQLException:=oEX)

                Catch oEX As Exception

                    newItem.Finalise(silo, sqlCodeActivityID, Exception:=oEX)

                Finally

                    ' The connection and adapter are released whether or not the query failed.
                    conn?.CloseConn()

                    conn.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed item goes back without filtering so the caller sees its error state;
                ' the outer Finally still hides the hourglass.
                If Not newItem.Success Then
                    Return newItem
                End If

            End If

            If newItem.IsMaxRows Then
                ' Raised for truncated data whether it came from the cache or the database.
                APSV.HandleDALIsMaxRows?.Invoke(newItem)
            End If

            ' Only the four filters that a broader cached item may leave open are applied; dates
            ' and consignment client already match exactly.
            Return newItem.ApplyLinq(AssetModelID,
                                     AssetTypeID,
                                     ServiceContractID,
                                     ServiceTypeID)

        Finally
            ' Runs on every return path, including the early failure return and cache hits where
            ' the hourglass was never shown.
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

''' <summary>
''' One cached query result with the filter values it was built from; MasterData, expiry and
''' Finalise come from Framework.CacheItem.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DateFrom As Nullable(Of Date)
    Public Property DateTo As Nullable(Of Date)
    Public Property AssetModelID As Nullable(Of Integer)
    Public Property AssetTypeID As Nullable(Of Integer)
    Public Property ConsignmentClientID As Nullable(Of Integer)
    Public Property ServiceContractID As Nullable(Of Integer)
    Public Property ServiceTypeID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds a new list on each read, giving one parameter per filter, named as the stored
    ''' procedure expects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same seven parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(
            ByVal DateFrom As Nullable(Of Date),
            ByVal DateTo As Nullable(Of Date),
            ByVal AssetModelID As Nullable(Of Integer),
            ByVal AssetTypeID As Nullable(Of Integer),
            ByVal ConsignmentClientID As Nullable(Of Integer),
            ByVal ServiceContractID As Nullable(Of Integer),
            ByVal ServiceTypeID As Nullable(Of Integer)
        )

        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ServiceContractID = ServiceContractID
        Me.ServiceTypeID = ServiceTypeID

    End Sub

    Public Function ApplyLinq(
            ByVal AssetModelID As Integer?,
            ByVal AssetTypeID As Integer?,
            ByVal ServiceContractID As Integer?,
            ByVal ServiceTypeID As Integer?
        ) As CacheItem

        ' Starts with this cached item's own filters, so the copy first describes what MasterData
        ' was built from.
        Dim newItem As New CacheItem(DateFrom,
            DateTo,
            Me.AssetModelID,
            Me.AssetTypeID,
            ConsignmentClientID,
            Me.ServiceContractID,
            Me.ServiceTypeID)

        'now assign the parameters that this code has been passed (these overwrite the ones that
        'this method has if there isn't a match, up to this point newItem has all of the
        'search parameters that MasterData was initially built from)
        newItem.AssetModelID = AssetModelID
        newItem.AssetTypeID = AssetTypeID
        newItem.ServiceContractID = ServiceContractID
        newItem.ServiceTypeID = ServiceTypeID
        ' Cache metadata is carried over so the caller sees the source item's ID, expiry and
        ' truncation flag.
        newItem.CacheItemID = CacheItemID
        newItem.CacheExpiryMins = CacheExpiryMins
        newItem.ExpiryDateTime = ExpiryDateTime
        newItem.ProcName = ProcName
        newItem.RootName = RootName
        newItem.RootDisplayName = RootDisplayName
        newItem.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            'use linq to query the data according to the search parameters passed in
            Dim linqResult As IEnumerable(Of DataRow) = Nothing

            Try
                ' A Nothing filter passes every row; otherwise the row's column must equal the
                ' filter value. A null column gives a null comparison, which Where treats as
                ' False, so such rows never match a set filter. For example, model 5 against
                ' all-models data keeps only rows whose ASSETMODELID is 5.
                linqResult = (From row In MasterData
                             Where (If(newItem.AssetModelID Is Nothing, True, newItem.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = newItem.AssetModelID)) _
                             AndAlso (If(newItem.AssetTypeID Is Nothing, True, newItem.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = newItem.AssetTypeID)) _
                             AndAlso (If(newItem.ServiceContractID Is Nothing, True, newItem.ServiceContractID.HasValue AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = newItem.ServiceContractID)) _
                             AndAlso (If(newItem.ServiceTypeID Is Nothing, True, newItem.ServiceTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.SERVICETYPEID) = newItem.ServiceTypeID))
                             Select row).ToList()

            Catch ex As Exception
                ' Wraps any filtering failure with a message naming this list, keeping the
                ' original as the inner exception.
                Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingCheckedInList", ex)
            End Try

            'if the linq result contains data, add it to newItem - otherwise add the MasterData schema only
            If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, which is why the row count is
                ' checked first.
                newItem.MasterData = linqResult.CopyToDataTable
            Else
                ' Clone copies columns but no rows, so the caller gets an empty table with the
                ' expected schema.
                newItem.MasterData = MasterData.Clone
            End If

        Else

            'since the linqParameters aren't being used, just return the contents of MasterData
            newItem.MasterData = MasterData.Copy

        End If

        ' A new item is returned; the cached item and its MasterData stay as they were.
        Return newItem

    End Function

End Class

End Namespace
