' Holds one cached item report result together with the five filter values that produced it. The
' same values feed two paths: SQLParameters turns them into stored procedure parameters, and
' ApplyLinq uses a request's values to cut a cached table down to the matching rows. ApplyLinq
' returns those rows in a new CacheItem that carries over this item's cache metadata.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_ItemReportList

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' A False flag means ApplyLinq applies no filtering on that column; only True restricts
        ''' rows.
        ''' </summary>
        Property HasAsset As Boolean
        Property HasNoAsset As Boolean
        Property LocationID As Integer?
        Property StockLocationStockLocationID As Integer?
        Property StockLocationTypeID As Integer?

        Public Sub New()
        End Sub

        Public Sub New(HasAsset As Boolean, HasNoAsset As Boolean, LocationID As Integer?, StockLocationStockLocationID As Integer?, StockLocationTypeID As Integer?)
            Me.HasAsset = HasAsset
            Me.HasNoAsset = HasNoAsset
            Me.LocationID = LocationID
            Me.StockLocationStockLocationID = StockLocationStockLocationID
            Me.StockLocationTypeID = StockLocationTypeID
        End Sub

        ''' <summary>
        ''' Builds a new list of five input parameters on each read, so each command gets its own
        ''' SqlParameter objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                        ParameterHelper.CreateParameter("HasAsset", SqlDbType.Bit, ParameterDirection.Input, HasAsset),
                        ParameterHelper.CreateParameter("HasNoAsset", SqlDbType.Bit, ParameterDirection.Input, HasNoAsset),
                        ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                        ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationStockLocationID),
                        ParameterHelper.CreateParameter("StockLocationTypeID", SqlDbType.Int, ParameterDirection.Input, StockLocationTypeID)
                    }
            End Get
        End Property
        ''' <summary>
        ''' A separate list holding the same five parameters, with a fresh set on each read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim myLinqParameters As New List(Of SqlParameter)
                myLinqParameters.AddRange(SQLParameters)
                Return myLinqParameters
            End Get
        End Property

        ''' <summary>
        ''' Keeps this item's LocationID but takes the other four filters from the request, since
        ''' the cache search already required LocationID to match.
        ''' </summary>
        Public Function ApplyLinq(HasAsset As Boolean, HasNoAsset As Boolean, StockLocationStockLocationID As Integer?, StockLocationTypeID As Integer?) As CacheItem

            Dim subsetCacheItem As New CacheItem(Me.HasAsset, Me.HasNoAsset, LocationID, Me.StockLocationStockLocationID, Me.StockLocationTypeID)

            subsetCacheItem.HasAsset = HasAsset
            subsetCacheItem.HasNoAsset = HasNoAsset
            subsetCacheItem.StockLocationStockLocationID = StockLocationStockLocationID
            subsetCacheItem.StockLocationTypeID = StockLocationTypeID

            ' The cache metadata is copied so the subset reports the same ID, expiry and
            ' truncation state as the cached item.
            subsetCacheItem.CacheItemID = CacheItemID
            subsetCacheItem.CacheExpiryMins = CacheExpiryMins
            subsetCacheItem.ExpiryDateTime = ExpiryDateTime
            subsetCacheItem.ProcName = ProcName
            subsetCacheItem.RootName = RootName
            subsetCacheItem.RootDisplayName = RootDisplayName
            subsetCacheItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filtered As IEnumerable(Of DataRow)
                ' ToList runs the query here; rows are read inside this Try, not at Count and
                ' CopyToDataTable below.
                Try

                    ' A True flag keeps rows whose column is True, and an ID keeps rows with an
                    ' equal value, so rows with a null ID drop out. With HasAsset True, HasNoAsset
                    ' False and StockLocationTypeID 3, only rows with HASASSET True and
                    ' STOCKLOCATIONTYPEID 3 stay. A DBNull in a checked flag column makes Field(Of
                    ' Boolean) throw, which surfaces as the wrapped exception.
                    filtered = (From row In MasterData
                                Where If(subsetCacheItem.HasAsset = True, row.Field(Of Boolean)(Fields.HASASSET) = subsetCacheItem.HasAsset, True) _
                                    AndAlso If(subsetCacheItem.HasNoAsset = True, row.Field(Of Boolean)(Fields.HASNOASSET) = subsetCacheItem.HasNoAsset, True) _
                                    AndAlso If(subsetCacheItem.StockLocationStockLocationID IsNot Nothing, subsetCacheItem.StockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = subsetCacheItem.StockLocationStockLocationID, True) _
                                    AndAlso If(subsetCacheItem.StockLocationTypeID IsNot Nothing, subsetCacheItem.StockLocationTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONTYPEID) = subsetCacheItem.StockLocationTypeID, True)
                                Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StockLocation_ItemReportList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is a Clone that has the schema but no rows.
                If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
                    subsetCacheItem.MasterData = filtered.CopyToDataTable
                Else
                    subsetCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, leaving the cached table untouched.
                subsetCacheItem.MasterData = MasterData.Copy
            End If

            Return subsetCacheItem

        End Function

    End Class

End Namespace
