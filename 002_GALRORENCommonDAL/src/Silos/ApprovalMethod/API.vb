' Serves the ApprovalMethod lookup list from an in-memory cache and calls usp_GetApprovalMethod
' when no usable entry exists. API.Get first drops expired entries, then picks the newest
' remaining entry that suits the caller's IsNotWeb flag. If none suits, it fills a new CacheItem
' from SQL, caps it at MaxRows and adds it to CacheItemList. A successful result then passes
' through CacheItem.ApplyLinq, which returns a new item with its own table filtered on the
' ISNOTWEB column.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ApprovalMethod
Public Class API


    ''' <summary>
    ''' True only when exactly one cached entry has this ID; no match and duplicate IDs both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As System.Int64) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id
                    ).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' With the default ConcurrentQueue behind a BlockingCollection, TryTake removes the oldest
    ''' entry first.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ApprovalMethod"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsNotWeb sets both the stored procedure parameter on a fresh fetch and the row filter
    ''' applied to the returned copy.
    ''' </summary>
    Public Function [Get](Optional IsNotWeb As Boolean = False) As CacheItem
        Dim item As New CacheItem(IsNotWeb)
        item.ProcName = "usp_GetApprovalMethod"
        item.RootName = "ApprovalMethod"
        item.RootDisplayName = "ApprovalMethod"
        Dim UserMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            'remove expired cache
            For i As Integer = 1 To CacheItemList.Count
                ' Each pass takes one entry and puts it back only if it has not expired. The loop
                ' bound is read once, so in FIFO order each entry present at the start is examined
                ' once.
                Dim _item As CacheItem = Nothing
                If CacheItemList.TryTake(_item) AndAlso _item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(_item)
            Next

            'get latest cache that is valid
            For Each _item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated entry is reused only when GeneralHelpers.ExactMatch accepts the
                ' cached and requested flags, because filtering cannot restore rows that were cut
                ' off.
                If _item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(_item.IsNotWeb, IsNotWeb) Then
                        item = _item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' A complete entry fetched with IsNotWeb True serves only IsNotWeb requests.
                    ' One fetched with False serves either flag; for example, a True request is
                    ' narrowed in ApplyLinq to rows whose ISNOTWEB is true.
                    If _item.IsNotWeb Then
                        If _item.IsNotWeb = IsNotWeb Then
                            item = _item
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        item = _item
                        Exit For
                    End If
                End If
            Next

            'Get data from sql db if not in cache
            If item.MasterData Is Nothing Then
                ' The fetch time in ticks becomes the entry's ID, which CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetApprovalMethod)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetApprovalMethod)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetApprovalMethod)
                Dim dbConn As New Connection
                Dim dbComm As SqlCommand
                Dim dbAdapt As New SqlDataAdapter
                Dim datax As New DataTable
                Dim AuditStart As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try
                    ' The hourglass is shown only on this database path, but the outer Finally
                    ' hides it on every return.
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
                    dbComm = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                    dbComm.Parameters.AddRange(item.SQLParameters.ToArray)
                    dbAdapt.SelectCommand = dbComm
                    datax.BeginLoadData()
                    dbAdapt.Fill(datax)
                    datax.EndLoadData()
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and IsMaxRows is set, which later triggers HandleDALIsMaxRows.
                    If datax.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        datax = datax.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If
                    item.MasterData = datax
                    ' A query that throws never reaches Add, so nothing is cached and the next
                    ' call goes to SQL again.
                    CacheItemList.Add(item)
                    item.Finalise(UserMsg, AuditStart)
                Catch sex As SqlException
                    item.Finalise(UserMsg, AuditStart, , , sex)
                Catch ex As Exception
                    item.Finalise(UserMsg, AuditStart, , ex)
                Finally
                    dbConn?.CloseConn()
                    dbConn.Dispose()
                    dbAdapt.Dispose()
                End Try
                ' A failed item is returned as it is, skipping the MaxRows notice and ApplyLinq.
                If Not item.Success Then Return item
            End If

            'User notification of data retrieved is MaxRows
            If item.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' Callers get a new item and table, so changing the result leaves the cached entry
            ' untouched.
            Return item.ApplyLinq(IsNotWeb)
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property IsNotWeb As Boolean

#Region "SQLParameters"
    ''' <summary>
    ''' Builds a new list on every read, and the fetch in API.Get reads it again for the command
    ''' instead of reusing Parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim _Params As New List(Of SQLParameter)
            _Params.Add(ParameterHelper.CreateParameter("IsNotWeb", SqlDbType.Bit, ParameterDirection.Input, IsNotWeb))
            Return _Params
        End Get
    End Property
#End Region

#Region "LinqParameters"
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim _Params As New List(Of SQLParameter)
            _Params.AddRange(SQLParameters)
            Return _Params
        End Get
    End Property
#End Region

    Public Sub New()

    End Sub

    Public Sub New(IsNotWeb As Boolean)
        Me.IsNotWeb = IsNotWeb
    End Sub

    Public Function ApplyLinq(IsNotWeb As Boolean) As CacheItem
        ' The copy takes the requested flag, not the cached one, and that flag decides the row
        ' filter.
        Dim item As New CacheItem(Me.IsNotWeb)
        item.IsNotWeb = IsNotWeb
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        ' LinqParameters always holds the single IsNotWeb parameter, so this filtering branch is
        ' the one that runs.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = (From row In MasterData
                        Where (Not item.IsNotWeb) _
                        OrElse (item.IsNotWeb AndAlso row.Field(Of Boolean)(Fields.ISNOTWEB))
                        Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ApprovalMethod", ex)
            End Try
            ' When no row passes, Clone gives an empty table with the same columns, because
            ' CopyToDataTable throws on an empty source.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then item.MasterData = rows.CopyToDataTable Else item.MasterData = MasterData.Clone
        Else
            item.MasterData = MasterData.Copy()
        End If

        Return item
    End Function

End Class

End Namespace
