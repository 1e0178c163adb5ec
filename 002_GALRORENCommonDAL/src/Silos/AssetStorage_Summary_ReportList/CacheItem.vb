' Holds the five optional filters for one call of the asset storage summary procedure, together
' with the cache data the base class carries. SQLParameters turns the filters into
' stored-procedure parameters. ApplyLinq hands callers a separate copy of the cached MasterData,
' narrowed by asset model and asset type, so one fetched result set can serve several requests
' without being changed.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetStorage_Summary_ReportList
'We make the CacheItem bespoke with this silo so that we can add bespoke cache behaviour.
'This silo is identical to cache behaviour to the main NONE Silo.
Public Class CacheItem
     Inherits Global.GALROREN.Common.DAL.Framework.CacheItem
    Property FromDate As Date?
    Property ToDate As Date?
    Property AssetModelID As Integer?
    Property AssetTypeID As Integer?
    Property ConsignmentClientID As Integer?

    ''' <summary>
    ''' Calls CreateParameter afresh on every read, so each read returns a new list of five input
    ''' parameters in a fixed order. A Nothing filter is passed through as its value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
}
        End Get
    End Property
    ''' <summary>
    ''' Copies SQLParameters into a new list, so changing the returned list leaves the item
    ''' untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter)
            lp.AddRange(SQLParameters)
            Return lp
        End Get
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal FromDate As Date?, ByVal ToDate As Date?, ByVal AssetModelID As Integer?, ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?)
               Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
    End Sub
    ''' <summary>
    ''' Builds the copy from this item's stored filters, then overwrites model and type with the
    ''' requested ones. The returned item therefore reports what the caller asked for, not how the
    ''' cache was fetched.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetTypeID As Integer?) As CacheItem
        'We must make a clone otherwise we end up modifying the original cache.
        Dim newCI As New CacheItem(FromDate, ToDate, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID)

        newCI.AssetModelID = AssetModelID
        newCI.AssetTypeID = AssetTypeID

        ' Copies identity, expiry and row-limit state so the filtered copy still points at the
        ' same cache entry and keeps its max-rows flag.
        newCI.CacheItemID = CacheItemID
        newCI.CacheExpiryMins = CacheExpiryMins
        newCI.ExpiryDateTime = ExpiryDateTime
        newCI.ProcName = ProcName
        newCI.RootName = RootName
        newCI.RootDisplayName = RootDisplayName
        newCI.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim ds As IEnumerable(Of DataRow)
                Try
                ' A null filter keeps every row. With AssetModelID 5, only rows whose ASSETMODELID
                ' is 5 pass. A row with a null ID compares to Nothing, which the lambda returns as
                ' False, so that row is dropped.
                ds = MasterData.AsEnumerable.Where(Function(row)
                                 Return (newCI.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = newCI.AssetModelID) AndAlso
                                        (newCI.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = newCI.AssetTypeID)
                             End Function).Select(Function(row) row).ToList()
                Catch ex As Exception
                ' Field throws if the column is missing or not an integer; the cause stays as the
                ' inner exception.
                Throw New Exception("Linq filtering exception for AssetStorage_Summary_ReportList", ex)
                End Try

            ' CopyToDataTable throws on an empty sequence, so this check sends the no-match case
            ' to Clone instead.
            If ds IsNot Nothing AndAlso ds.Count > 0 Then
                newCI.MasterData = ds.CopyToDataTable
            Else
                ' Clone gives the same columns with no rows, so an empty result still has the
                ' expected schema.
                newCI.MasterData = MasterData.Clone
            End If
        Else
            'If we have no linq parameters, then we are effectively caching the same data for the procedure which has no params at each root.
            newCI.MasterData = MasterData.Copy
        End If
        Return newCI
    End Function

End Class
End Namespace
