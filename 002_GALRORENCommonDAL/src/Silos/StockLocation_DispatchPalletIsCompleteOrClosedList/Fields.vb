' Holds the column names of the procedure's result set as shared string fields, so code reading
' DataRow columns uses one spelling per column.
Imports System

Namespace Silos.StockLocation_DispatchPalletIsCompleteOrClosedList

  Public Module Fields

    ''' <summary>
    ''' ApplyLinq filters by this and three other fields through DataRow.Field, so each value must
    ''' equal the result column's name.
    ''' </summary>
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
    Public DISPATCHPALLETSTOCKLOCATIONNAME As String = "DISPATCHPALLETSTOCKLOCATIONNAME"
    Public LAYERCOUNT As String = "LAYERCOUNT"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public STOCKLOCATIONSTATUSNAME As String = "STOCKLOCATIONSTATUSNAME"
    Public STOCKLOCATIONSTOCKLOCATIONID As String = "STOCKLOCATIONSTOCKLOCATIONID"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ISSELECTED As String = "ISSELECTED"
    Public DISPATCHORDERFULLNAME As String = "DISPATCHORDERFULLNAME"
    Public SALESORDERLINE_ISINSTOCKCOUNT As String = "SALESORDERLINE_ISINSTOCKCOUNT"

  End Module
End Namespace
