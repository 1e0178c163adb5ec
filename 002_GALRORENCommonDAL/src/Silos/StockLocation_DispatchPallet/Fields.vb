' Gathers upper-case field names for the dispatch pallet stock location silo as module-level
' strings, so code can refer to them by identifier instead of repeating literals.
Namespace Silos.StockLocation_DispatchPallet
''' <summary>
''' Members of a Public Module can be used without the module name once this namespace is imported.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Every value matches its variable name, so adding a field means adding a line in the same
    ''' form.
    ''' </summary>
    Public DISPATCHPALLETMOVEMENTCOUNT As String = "DISPATCHPALLETMOVEMENTCOUNT"
    Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISCLOSED As String = "ISCLOSED"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public ISEMPTY As String = "ISEMPTY"
    Public ISNOTCLOSED As String = "ISNOTCLOSED"
    Public LAYERCOUNT As String = "LAYERCOUNT"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKLOCATIONSTATUSNAME As String = "STOCKLOCATIONSTATUSNAME"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public PARENTSTOCKLOCATIONNAME As String = "PARENTSTOCKLOCATIONNAME"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public CLOSEDTEXT As String = "CLOSEDTEXT"
    Public COMPLETEDTEXT As String = "COMPLETEDTEXT"
    Public ISONLOAD As String = "ISONLOAD"
    Public TOTALMOVEMENTCOUNT As String = "TOTALMOVEMENTCOUNT"
    ''' <summary>
    ''' The underscore is part of both the identifier and the value, so text compared against it
    ''' must include it.
    ''' </summary>
    Public SALESORDERLINE_ISINSTOCKCOUNT As String = "SALESORDERLINE_ISINSTOCKCOUNT"
End Module
End Namespace
