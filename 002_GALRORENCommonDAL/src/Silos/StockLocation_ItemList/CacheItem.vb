' Carries the five filter values of one stock-location item-list query, with the inherited cached
' data, and turns them into stored-procedure parameters. API.Get keeps these items in its cache
' and calls ApplyLinq on the one it picks. ApplyLinq returns a new item that holds the caller's
' filters and a filtered copy of the cached rows, so the cached table stays unchanged.
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_ItemList
<Serializable>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property HasAsset As Boolean
    Public Property StockLocationStockLocationID As Integer?
    Public Property StockLocationTypeID As Integer?
    Public Property HasNoAsset As Boolean
    Public Property LocationID As Integer?

    ''' <summary>
    ''' JsonIgnore keeps the parameter lists out of JSON output; they are rebuilt from the
    ''' properties on each read.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("HasAsset", SqlDbType.Bit, ParameterDirection.Input, HasAsset),
                ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationStockLocationID),
                ParameterHelper.CreateParameter("StockLocationTypeID", SqlDbType.Int, ParameterDirection.Input, StockLocationTypeID),
                ParameterHelper.CreateParameter("HasNoAsset", SqlDbType.Bit, ParameterDirection.Input, HasNoAsset),
                ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)
            }
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(HasAsset As Boolean, StockLocationStockLocationID As Integer?, StockLocationTypeID As Integer?, HasNoAsset As Boolean, LocationID As Integer?)
        MyBase.New()
        Me.HasAsset = HasAsset
        Me.StockLocationStockLocationID = StockLocationStockLocationID
        Me.StockLocationTypeID = StockLocationTypeID
        Me.HasNoAsset = HasNoAsset
        Me.LocationID = LocationID
    End Sub

    ''' <summary>
    ''' LocationID is not a parameter; the result keeps this item's LocationID, which Get has
    ''' already matched exactly.
    ''' </summary>
    Public Function ApplyLinq(HasAsset As Boolean, StockLocationStockLocationID As Integer?, StockLocationTypeID As Integer?, HasNoAsset As Boolean) As CacheItem
        ' The constructor arguments are replaced by the With block for the four filters, so only
        ' LocationID keeps this item's value.
        Dim result As New CacheItem(Me.HasAsset, Me.StockLocationStockLocationID, Me.StockLocationTypeID, Me.HasNoAsset, LocationID) With {
            .HasAsset = HasAsset,
            .StockLocationStockLocationID = StockLocationStockLocationID,
            .StockLocationTypeID = StockLocationTypeID,
            .HasNoAsset = HasNoAsset,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        ' A filter that is unset (False or Nothing) lets every row pass; a filter that is set
        ' needs the row's column to match. For example, HasAsset True with StockLocationTypeID 3
        ' keeps rows where HASASSET is true and STOCKLOCATIONTYPEID is 3. A null column value
        ' compares as Nothing, which the Where treats as False, so such rows drop out when that
        ' filter is set.
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rowCollection As IEnumerable(Of DataRow)
            Try
                ' ToList runs the query here, so row-level errors, such as a missing column, are
                ' wrapped here too, not raised when Count runs below.
                rowCollection = Me.MasterData.AsEnumerable.
                    Where(Function(row) _
                        (Not HasAsset OrElse (HasAsset AndAlso row.Field(Of Boolean)(Fields.HASASSET))) AndAlso
                        (StockLocationStockLocationID Is Nothing OrElse (Not StockLocationStockLocationID Is Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = StockLocationStockLocationID)) AndAlso
                        (StockLocationTypeID Is Nothing OrElse (Not StockLocationTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONTYPEID) = StockLocationTypeID)) AndAlso
                        (Not HasNoAsset OrElse (HasNoAsset AndAlso row.Field(Of Boolean)(Fields.HASNOASSET)))
                    ).Select(Function(row) row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockLocation_ItemList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives an
            ' empty table with the same columns.
            If Not rowCollection Is Nothing AndAlso rowCollection.Count > 0 Then
                result.MasterData = rowCollection.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and the rows, so the caller never holds the cached
            ' table itself.
            result.MasterData = MasterData.Copy
        End If
        Return result
    End Function
End Class
End Namespace
