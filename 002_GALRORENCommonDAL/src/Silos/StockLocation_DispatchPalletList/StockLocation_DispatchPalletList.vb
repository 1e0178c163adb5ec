' Produces a narrowed copy of a cached StockLocation_DispatchPalletList result. ApplyLinq builds a
' new CacheItem that carries this item's metadata and the caller's filter values. When LINQ
' parameters are present, it keeps only the MasterData rows that match every supplied value;
' otherwise it copies the whole table. The Fields module holds the column names that the row
' lookups use.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DispatchPalletList

Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem







    ''' <summary>
    ''' Returns a new item, so the cached original and its MasterData stay untouched. An argument
    ''' left as Nothing places no restriction on rows: passing only LocationID 5 keeps every row
    ''' whose LOCATIONID is 5, whatever its other columns hold.
    ''' </summary>
    Public Function ApplyLinq(DispatchPalletStockLocationName As String, LocationID As Int32?, DispatchOrderID As Int32?, DispatchLoadID As Int32?, DispatchToClientID As Int32?, StockLocationStockLocationID As Int32?) As CacheItem
        ' The constructor receives this item's current values, including
        ' FilterStockLocationStatusID, which carries over unchanged; the six filter fields are
        ' then overwritten with the arguments.
        Dim _CacheItem = New CacheItem(Me.DispatchPalletStockLocationName, Me.LocationID, Me.DispatchOrderID, Me.DispatchLoadID, Me.DispatchToClientID, Me.StockLocationStockLocationID, Me.FilterStockLocationStatusID)
        _CacheItem.DispatchPalletStockLocationName = DispatchPalletStockLocationName
        _CacheItem.LocationID = LocationID
        _CacheItem.DispatchOrderID = DispatchOrderID
        _CacheItem.DispatchLoadID = DispatchLoadID
        _CacheItem.DispatchToClientID = DispatchToClientID
        _CacheItem.StockLocationStockLocationID = StockLocationStockLocationID
        _CacheItem.CacheItemID = CacheItemID
        _CacheItem.CacheExpiryMins = CacheExpiryMins
        _CacheItem.ExpiryDateTime = ExpiryDateTime
        _CacheItem.ProcName = ProcName
        _CacheItem.RootName = RootName
        _CacheItem.RootDisplayName = RootDisplayName
        _CacheItem.IsMaxRows = IsMaxRows

        ' Rows are narrowed only when LinqParameters has entries; with none, the arguments are
        ' still stored on the new item but every row is kept.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim FilteredResults As IEnumerable(Of DataRow)
            ' The name match ignores case and treats a null column as an empty string, so "bay 1"
            ' matches "BAY 1". For an ID filter that is set, a null column gives Nothing from the
            ' nullable comparison, which the Where treats as false, so that row is dropped.
            Try
                'Set up Lambda query on the StockLocation_DispatchPalletList master DataTable
                ' Linq condition handler for exact matches .. empty sql parameter values will be ignored
                FilteredResults = (From row In MasterData.AsEnumerable()
                                  Where (_CacheItem.DispatchPalletStockLocationName Is Nothing OrElse (_CacheItem.DispatchPalletStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.DISPATCHPALLETSTOCKLOCATIONNAME), "").ToUpper() = _CacheItem.DispatchPalletStockLocationName.ToUpper())) _
AndAlso (Not _CacheItem.LocationID.HasValue OrElse (_CacheItem.LocationID.HasValue AndAlso row.Field(Of Int32?)(Fields.LOCATIONID) = _CacheItem.LocationID)) _
AndAlso (Not _CacheItem.DispatchOrderID.HasValue OrElse (_CacheItem.DispatchOrderID.HasValue AndAlso row.Field(Of Int32?)(Fields.DISPATCHORDERID) = _CacheItem.DispatchOrderID)) _
AndAlso (Not _CacheItem.DispatchLoadID.HasValue OrElse (_CacheItem.DispatchLoadID.HasValue AndAlso row.Field(Of Int32?)(Fields.DISPATCHLOADID) = _CacheItem.DispatchLoadID)) _
AndAlso (Not _CacheItem.DispatchToClientID.HasValue OrElse (_CacheItem.DispatchToClientID.HasValue AndAlso row.Field(Of Int32?)(Fields.DISPATCHTOCLIENTID) = _CacheItem.DispatchToClientID)) _
AndAlso (Not _CacheItem.StockLocationStockLocationID.HasValue OrElse (_CacheItem.StockLocationStockLocationID.HasValue AndAlso row.Field(Of Int32?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = _CacheItem.StockLocationStockLocationID))
                                  Select row).ToList() 'Return the whole row - you must keep this here
            Catch ex As Exception
                ' Wraps any failure while reading row fields, such as a missing column or a type
                ' mismatch, and keeps the original error as InnerException.
                Throw New Exception("Linq filtering exception for StockLocation_DispatchPalletList", ex)
            End Try

            ' The query has already run inside the Try above, so row fields were read there rather
            ' than here.
            If FilteredResults IsNot Nothing AndAlso FilteredResults.Count > 0 Then 'Create the filtered table based on returned records
                ' CopyToDataTable throws on an empty sequence, which is why the count is checked
                ' first.
                _CacheItem.MasterData = FilteredResults.CopyToDataTable()
            Else
                ' With no matches, Clone gives the same columns with zero rows, so callers still
                ' receive an empty table with a valid schema.
                _CacheItem.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy duplicates schema and rows, so edits to the returned table do not reach the
            ' cached one.
            _CacheItem.MasterData = MasterData.Copy()
        End If

        Return _CacheItem
    End Function

End Class

Partial Public Module Fields
    ''' <summary>
    ''' Each constant's value equals its name and must match a MasterData column name for the
    ''' row.Field lookups to succeed.
    ''' </summary>
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
    Public DISPATCHPALLETSTOCKLOCATIONNAME As String = "DISPATCHPALLETSTOCKLOCATIONNAME"
    Public LAYERCOUNT As String = "LAYERCOUNT"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public STOCKLOCATIONSTATUSNAME As String = "STOCKLOCATIONSTATUSNAME"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public ISACTIVE As String = "ISACTIVE"
    Public DISPATCHLOADNOTEXT As String = "DISPATCHLOADNOTEXT"
    Public DISPATCHTOSHORTADDRESS As String = "DISPATCHTOSHORTADDRESS"
    Public DISPATCHTOCLIENTID As String = "DISPATCHTOCLIENTID"
    Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public STOCKLOCATIONSTOCKLOCATIONID As String = "STOCKLOCATIONSTOCKLOCATIONID"
    Public FILTERSTOCKLOCATIONSTATUSID As String = "FILTERSTOCKLOCATIONSTATUSID"
    Public DISPATCHORDERSTATUSNAME As String = "DISPATCHORDERSTATUSNAME"
    Public SALESORDERLINE_ISINSTOCKCOUNT As String = "SALESORDERLINE_ISINSTOCKCOUNT"
End Module

End Namespace
