Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.AssetStorage_List
''' <summary>
''' Cache entry for the asset storage list. The five filter values become the stored procedure
''' parameters and also drive the in-memory filtering in ApplyLinq.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property FromDate As Nullable(Of Date)
    Property ToDate As Nullable(Of Date)
    Property AssetModelID As Nullable(Of Integer)
    Property AssetTypeID As Nullable(Of Integer)
    Property ConsignmentClientID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same five parameters as SQLParameters, so it is never empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim LinqParams As New List(Of SqlClient.SqlParameter)
            LinqParams.AddRange(SQLParameters)
            Return LinqParams
        End Get
    End Property

    Sub New()

    End Sub

    Sub New(ByVal FromDate As Nullable(Of Date), ByVal ToDate As Nullable(Of Date), ByVal AssetModelID As Nullable(Of Integer), ByVal AssetTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer))
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
    End Sub

    'General method to return an object as required - called by the DAL when returning cached data.
    'The object state populates the WHERE clauses for Linq queries that are specific to this cache item
    'https://stackoverflow.com/questions/1716175/how-to-get-return-new-results-from-linq-query-on-a-datatable
    Public Function ApplyLinq(ByVal AssetModelID As Nullable(Of Integer), ByVal AssetTypeID As Nullable(Of Integer)) As CacheItem
        Dim NewCacheItem = New CacheItem(Me.FromDate, Me.ToDate, Me.AssetModelID, Me.AssetTypeID, Me.ConsignmentClientID)

        ' The arguments replace the cached values, so Nothing for either means no filter on that
        ' column. The dates and client stay as cached.
        NewCacheItem.AssetModelID = AssetModelID
        NewCacheItem.AssetTypeID = AssetTypeID

        'Copy base class properties
        NewCacheItem.CacheItemID = Me.CacheItemID
        NewCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        NewCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        NewCacheItem.ProcName = Me.ProcName
        NewCacheItem.RootName = Me.RootName
        NewCacheItem.RootDisplayName = Me.RootDisplayName
        NewCacheItem.IsMaxRows = Me.IsMaxRows

        'Add the Linq and fields data table
        'If LinqParameters has parameters against it, then we run a Linq query against it which return the required records. Otherwise we simply return master data
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            ' ToList runs the query inside this Try, so row values are read here, not when
            ' rows is counted and copied below. A row whose column is null never
            ' matches a set filter, because the nullable comparison yields Nothing, which Where
            ' treats as false.
            Try
                'The following returns an EnumerableRowCollection https ://docs.microsoft.com/en-us/dotnet/api/system.data.datatableextensions.asenumerable?view=netframework-4.7.2
                'The EnumerableRowCollection derives from IEnumerable<DataRow> 
                'So, in our code below we are using "Dim rows As IEnumerable(Of DataRow)"
                rows = (From row In MasterData Where (NewCacheItem.AssetModelID Is Nothing OrElse (row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = NewCacheItem.AssetModelID)) AndAlso
                                               (NewCacheItem.AssetTypeID Is Nothing OrElse (row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = NewCacheItem.AssetTypeID))).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for AssetStorage_List", ex)
            End Try

            ' CopyToDataTable throws when there are no rows, so an empty result gets Clone
            ' instead, which copies the columns but no data.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                NewCacheItem.MasterData = rows.CopyToDataTable
            Else
                NewCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy takes schema and rows, so callers never change the cached table itself.
            NewCacheItem.MasterData = MasterData.Copy
        End If

        Return NewCacheItem
    End Function
End Class
End Namespace
