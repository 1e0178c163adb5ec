' Names the report's result columns, so row lookups use one spelling for each column.
Namespace Silos.StockLocation_ItemReportList

    ''' <summary>
    ''' ApplyLinq reads HASASSET, HASNOASSET, STOCKLOCATIONSTOCKLOCATIONID and STOCKLOCATIONTYPEID;
    ''' the filtering does not use the other names.
    ''' </summary>
    Public Module Fields

        Public ASSETCOUNT As String = "ASSETCOUNT"
        Public HASASSET As String = "HASASSET"
        Public HASNOASSET As String = "HASNOASSET"
        Public ITEMSTOCKLOCATIONID As String = "ITEMSTOCKLOCATIONID"
        Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public STOCKLOCATIONSTOCKLOCATIONID As String = "STOCKLOCATIONSTOCKLOCATIONID"
        Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
        Public STOCKLOCATIONTYPEID As String = "STOCKLOCATIONTYPEID"
        Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"

    End Module

End Namespace
