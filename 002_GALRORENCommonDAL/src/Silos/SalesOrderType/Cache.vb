' Caches sales order type rows loaded from a stored procedure and serves filtered copies of them.
' API.Get first drops expired entries from the shared CacheItemList. It then looks for a cached
' entry broad enough to answer the request. Only on a miss does it open a connection, run
' usp_GetSalesOrderType with the request's parameters, trim the result to MaxRows and add it to
' the list. Either way the answer comes from CacheItem.ApplyLinq, which filters the cached table
' in memory by the requested ID and user-option flag into a new item.
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderType

    Public Class API

        ''' <summary>
        ''' Shared by every Get call on this instance; the blocking collection lets housekeeping
        ''' take and re-add entries while loads add new ones.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderType"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' True only when exactly one entry carries this ID, so zero or duplicate matches both give
        ''' False; IDs are the DateTime ticks taken when an entry is loaded.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return _
                    (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' An omitted IsUserOption becomes False, which applies no user-option filter, and an
        ''' omitted SalesOrderTypeID means all types. The result is either a filtered copy from
        ''' ApplyLinq or, after a failed load, the uncached request item carrying its error state.
        ''' </summary>
        Public Function [Get](
                        Optional ByVal SalesOrderTypeID As Integer? = Nothing,
                        Optional ByVal IsUserOption As Boolean = Nothing
                        ) As CacheItem
            Dim cacheItem As CacheItem = New CacheItem(SalesOrderTypeID, IsUserOption)

            cacheItem.ProcName = "usp_GetSalesOrderType"
            cacheItem.RootName = "SalesOrderType"
            cacheItem.RootDisplayName = "SalesOrderType"

            Dim errorMessage As String = Nothing

            ' Activity is stamped before any cache or database work.
            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' housekeeping: remove stale items
                For i As Integer = 1 To Me.CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The count is read once when the loop starts, so each existing entry is taken
                    ' once from the front of the default queue-backed collection. It is put back
                    ' at the end only if its expiry is still in the future. Example: with three
                    ' entries and one expired, two remain in their original order.
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(item)
                Next

                ' try to get the data item from the cache
                For Each item In (From cachedItem In Me.CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                    ' Entries are tried newest expiry first. A truncated entry holds only its
                    ' first MaxRows rows, so a narrower subset of it could be incomplete; it is
                    ' reused only for identical parameters.
                    If item.IsMaxRows Then
                        If ExactMatch(item.SalesOrderTypeID, SalesOrderTypeID) AndAlso
                        ExactMatch(item.IsUserOption, IsUserOption) Then
                            cacheItem = item
                            Exit For
                        End If
                    ElseIf Not item.SalesOrderTypeID.HasValue OrElse ExactMatch(item.SalesOrderTypeID, SalesOrderTypeID) Then
                        ' An untruncated entry can answer a request when it was loaded with no ID
                        ' or the same ID, and with no user-option filter or the same flag, because
                        ' ApplyLinq narrows its rows afterwards. Example: an entry loaded with
                        ' (Nothing, False) serves a request for (5, True).
                        If Not item.IsUserOption OrElse item.IsUserOption = IsUserOption Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' if it's not in the cache then we need to load it.
                If cacheItem.MasterData Is Nothing Then
                    ' The ticks become the ID that CacheExists looks up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, lifetime in minutes and row cap are all read per procedure from the
                    ' data layer settings.
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderType)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderType)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderType)

                    ' we need to load it
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTime As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the list kept in Parameters
                    ' and the one added to the command are separate lists.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' If the open fails, the exception carries the connection's error text and
                        ' the general Catch below records it on the item.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }
                            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            ' save the data to the cache
                            ' if more the cache MaxRows + 1 then remove the last row
                            If dt.Rows.Count > cacheItem.MaxRows Then
                                ' Example: with MaxRows 500 and 501 rows returned, the first 500
                                ' are kept and the entry is flagged, so later lookups reuse it
                                ' only on an exact match.
                                cacheItem.IsMaxRows = True
                                dt = dt.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
                            End If
                            cacheItem.MasterData = dt
                            ' Only a successful fill reaches the cache; an item that fails is
                            ' never added to CacheItemList.
                            Me.CacheItemList.Add(cacheItem)

                            cacheItem.Finalise(errorMessage, startTime, Nothing, Nothing, Nothing, False)
                        Else
                            Throw New Exception(conn.ConnectionError)
                        End If
                    Catch ex As SqlException
                        ' SQL errors and other errors go into separate Finalise arguments; in both
                        ' cases the item stays out of the cache.
                        cacheItem.Finalise(errorMessage, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(errorMessage, startTime, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns the request item itself, and the outer Finally still
                    ' hides the hourglass.
                    If cacheItem.Success = False Then Return cacheItem
                End If

                ' The truncation handler fires whether the truncated data was just loaded or came
                ' from the cache.
                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' Filtering into a new item keeps the cached table itself out of callers' hands.
                Return cacheItem.ApplyLinq(SalesOrderTypeID, IsUserOption)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Holds the request parameters for usp_GetSalesOrderType alongside the loaded table and cache
    ''' metadata from the base class.
    ''' </summary>
    Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property SalesOrderTypeID As Integer?

        Public Property IsUserOption As Boolean
        ''' <summary>
        ''' A new two-parameter list is built on every read, taking the current property values.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("SalesOrderTypeID", SqlDbType.Int, ParameterDirection.Input, SalesOrderTypeID),
                    ParameterHelper.CreateParameter("IsUserOption", SqlDbType.Bit, ParameterDirection.Input, IsUserOption)
            }
            End Get
        End Property

        ' linq parameters to filter the cached items.
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(
                        ByVal SalesOrderTypeID As Integer?,
                        ByVal IsUserOption As Boolean)
            Me.SalesOrderTypeID = SalesOrderTypeID
            Me.IsUserOption = IsUserOption
        End Sub

        ''' <summary>
        ''' Copies the cache metadata from this entry but takes the requested parameters, then
        ''' filters MasterData by them.
        ''' </summary>
        Public Function ApplyLinq(
                        ByVal SalesOrderTypeID As Integer?,
                        ByVal IsUserOption As Boolean) As CacheItem
            Dim result As New CacheItem(Me.SalesOrderTypeID, Me.IsUserOption)
            result.SalesOrderTypeID = SalesOrderTypeID
            result.IsUserOption = IsUserOption
            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A null ID keeps every type, and a False IsUserOption applies no flag filter,
                    ' while True keeps only rows whose ISUSEROPTION is true. Example: a request
                    ' for (7, False) over an all-types entry keeps only the rows with
                    ' SALESORDERTYPEID 7.
                    rows = (From row In Me.MasterData.AsEnumerable()
                           Where (Not result.SalesOrderTypeID.HasValue OrElse (result.SalesOrderTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.SALESORDERTYPEID) = result.SalesOrderTypeID)) AndAlso
                                 (Not result.IsUserOption OrElse (result.IsUserOption AndAlso row.Field(Of Boolean)(Fields.ISUSEROPTION)))
                           Select row).ToList()
                Catch ex As Exception
                    ' Failures here, such as a missing column or a wrong column type, are wrapped
                    ' with the silo name.
                    Throw New Exception("Linq filtering exception for SalesOrderType", ex)
                End Try

                ' CopyToDataTable throws on an empty row sequence, so a result with no matches
                ' uses Clone instead, which keeps the columns but no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    result.MasterData = rows.CopyToDataTable()
                Else
                    result.MasterData = Me.MasterData.Clone()
                End If
            Else
                result.MasterData = Me.MasterData.Copy()
            End If

            Return result
        End Function
    End Class

    ''' <summary>
    ''' Column names of the stored procedure result; ApplyLinq reads SALESORDERTYPEID and
    ''' ISUSEROPTION from here.
    ''' </summary>
    Public Module Fields

        Public SALESORDERTYPEID As String = "SALESORDERTYPEID"
        Public SALESORDERTYPENAME As String = "SALESORDERTYPENAME"
        Public ISINCOMING As String = "ISINCOMING"
        Public ISTRANSFER As String = "ISTRANSFER"
        Public ISREPATRIATIONTRANSFER As String = "ISREPATRIATIONTRANSFER"
        Public ISUSEROPTION As String = "ISUSEROPTION"
    End Module

End Namespace

Namespace Silos.SalesOrderTransferLine_ValidImport

    ''' <summary>
    ''' Carries a single nullable sales order ID, which is passed unchanged to the SQL parameter.
    ''' </summary>
    Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property SalesOrderID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
            }
            End Get
        End Property

        ' linq parameters to filter the cached items.
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Holds the same parameters as SQLParameters, copied into a new list.
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(
                       ByVal SalesOrderID As Integer?)
            Me.SalesOrderID = SalesOrderID
        End Sub
    End Class

    ''' <summary>
    ''' Column names expected in the transfer import line result.
    ''' </summary>
    Public Module Fields

        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public ROWNO As String = "ROWNO"
        Public SALESORDERID As String = "SALESORDERID"
        Public IMPORTTRANSFERORDERLINEID As String = "IMPORTTRANSFERORDERLINEID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"

    End Module
End Namespace
