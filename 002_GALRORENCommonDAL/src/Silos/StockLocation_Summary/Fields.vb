' Names the columns of the StockLocation_Summary result as upper-case strings; ApplyLinq reads
' HASNOASSET by this name.
Namespace Silos.StockLocation_Summary

  Public Module Fields

    Public ASSETCOUNT As String = "ASSETCOUNT"
    Public DELIVERYPALLETCOUNT As String = "DELIVERYPALLETCOUNT"
    Public DISPATCHPALLETCOUNT As String = "DISPATCHPALLETCOUNT"
    Public HANDLINGUNITCOUNT As String = "HANDLINGUNITCOUNT"
    Public LOCATIONID As String = "LOCATIONID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public HASASSET As String = "HASASSET"
    ''' <summary>
    ''' Read as a non-nullable Boolean during filtering, so null values in this column make that
    ''' filtering fail.
    ''' </summary>
    Public HASNOASSET As String = "HASNOASSET"
    Public STOCKCAGENOHANDLINGUNITCOUNT As String = "STOCKCAGENOHANDLINGUNITCOUNT"

  End Module

End Namespace
