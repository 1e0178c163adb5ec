' Serves failure-type rows from an in-memory cache and queries the usp_GetFailureType stored
' procedure only when no usable cached table exists. API.Get first drops expired items from
' CacheItemList. It then reuses the newest-expiring item that covers the requested FailureTypeID,
' or else fills a new CacheItem from SQL Server, trims it to a configured row limit and stores it.
' On success the caller gets a copy filtered by CacheItem.ApplyLinq rather than the cached item
' itself, and Fields supplies the column name that filter reads.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.FailureType

#Region "API Class"

Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Shared cache: Get prunes it and adds to it, and CacheExists searches it by CacheItemID.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "FailureType"
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the ID, so both duplicates and no match give
            ' False.
            Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Function [Get](Optional FailureTypeID As Nullable(Of Integer) = Nothing) As CacheItem
        Dim ci As New CacheItem(FailureTypeID)
        ci.ProcName = "usp_GetFailureType"
        ci.RootName = "FailureType"
        ci.RootDisplayName = "FailureType"
        Dim ErrorMessage As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' Count is read once, and each TryTake removes one item from the queue-ordered
            ' collection, with unexpired items going back at the end. Every item present at the
            ' start is therefore checked once, and expired ones are dropped.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
                ' A truncated table may lack rows, so it is reused only for the identical
                ' FailureTypeID. A table loaded with no FailureTypeID holds every row and can
                ' serve any request; for example, a full cached load serves Get(5), which
                ' ApplyLinq then narrows to ID 5.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.FailureTypeID, FailureTypeID) Then
                        ci = item
                        Exit For
                    End If
                Else
                    If item.FailureTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.FailureTypeID, FailureTypeID) Then
                        ci = item
                        Exit For
                    End If
                End If
            Next
            ' MasterData is still Nothing only when no cached item was picked, so this branch
            ' loads fresh data and stamps the item with the current tick count as its ID.
            If ci.MasterData Is Nothing Then
                ci.CacheItemID = DateTime.Now.Ticks
                ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFailureType)
                ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFailureType)
                ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFailureType)
                Dim Con As New Framework.Connection
                Dim comm As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim MethodStartedTicks As Long = DateTime.Now.Ticks
                ci.Parameters = ci.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not Con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Con.ConnectionError)
                    End If
                    comm = New SqlClient.SqlCommand With {.Connection = Con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    ' SQLParameters builds new parameter objects on each read, so the command gets
                    ' its own set, separate from the list stored in ci.Parameters.
                    comm.Parameters.AddRange(ci.SQLParameters.ToArray)
                    da.SelectCommand = comm
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Past the configured limit, only the first MaxRows rows are kept and the item
                    ' is flagged as partial for later lookups. For example, MaxRows 500 with 620
                    ' rows returned keeps rows 1 to 500. When MaxRows is Nothing, the comparison
                    ' is not True and nothing is cut.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If
                    ci.MasterData = dt
                    ' Only a filled table reaches this line, because both catch paths skip it, so
                    ' failed loads are not cached.
                    CacheItemList.Add(ci)
                    ci.Finalise(ErrorMessage, MethodStartedTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ci.Finalise(ErrorMessage, MethodStartedTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(ErrorMessage, MethodStartedTicks, Nothing, ex, Nothing, False)
                Finally
                    If Con IsNot Nothing Then
                        Con.CloseConn()
                    End If
                    Con.Dispose()
                    da.Dispose()
                End Try
                ' A failed load returns the unfiltered item, so the caller sees Success as False.
                If Not ci.Success Then Return ci
            End If
            If ci.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If
            ' Returning a filtered copy leaves the cached table intact for later calls.
            Return ci.ApplyLinq(FailureTypeID)
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

#End Region

#Region "CacheItem Class"

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property FailureTypeID As Nullable(Of Integer)
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("FailureTypeID", SqlDbType.Int, ParameterDirection.Input, FailureTypeID)}
        End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Params As New List(Of SqlClient.SqlParameter)
            ' The list always holds the single FailureTypeID parameter, so ApplyLinq takes its
            ' filtering branch.
            Params.AddRange(SQLParameters)
            Return Params
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(FailureTypeID As Nullable(Of Integer))
        Me.FailureTypeID = FailureTypeID
    End Sub
    Public Function ApplyLinq(FailureTypeID As Nullable(Of Integer)) As CacheItem
        Dim cn As New CacheItem(Me.FailureTypeID)
        cn.FailureTypeID = FailureTypeID
        cn.CacheItemID = CacheItemID
        cn.CacheExpiryMins = CacheExpiryMins
        cn.ExpiryDateTime = ExpiryDateTime
        cn.ProcName = ProcName
        cn.RootName = RootName
        cn.RootDisplayName = RootDisplayName
        cn.IsMaxRows = IsMaxRows
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing FailureTypeID keeps every row; otherwise only rows whose FAILURETYPEID
                ' equals it are kept.
                rows = (From row In MasterData Where cn.FailureTypeID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.FAILURETYPEID) = cn.FailureTypeID).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for FailureType", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches yields a Clone: the same
            ' columns with zero rows.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                cn.MasterData = rows.CopyToDataTable
            Else
                cn.MasterData = MasterData.Clone
            End If
        Else
            cn.MasterData = MasterData.Copy
        End If
        Return cn
    End Function
End Class

#End Region

#Region "Fields Module"

Public Module Fields
    Public FAILURETYPEID As String = "FAILURETYPEID"
    Public FAILURETYPENAME As String = "FAILURETYPENAME"
    Public ISCRITICAL As String = "ISCRITICAL"
End Module

#End Region

End Namespace
