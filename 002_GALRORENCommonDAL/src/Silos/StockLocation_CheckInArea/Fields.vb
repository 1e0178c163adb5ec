' Holds the column names expected in the check-in-area stock location result rows, as public
' string fields.
Namespace Silos.StockLocation_CheckInArea
Public Module Fields

#Region " Field Name Constants "

    Public STOCKCAGEDEFAULTLAYERCOUNT As String = "STOCKCAGEDEFAULTLAYERCOUNT"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public LOCATIONID As String = "LOCATIONID"
#End Region

End Module
End Namespace
