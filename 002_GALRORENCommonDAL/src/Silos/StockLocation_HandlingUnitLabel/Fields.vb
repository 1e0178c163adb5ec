' Result-set column names for the label procedure; being module fields, they are public and can be
' reassigned.
Namespace Silos.StockLocation_HandlingUnitLabel
    Public Module Fields
        Public COMPOSITECLIENTNAME As String = "COMPOSITECLIENTNAME"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"
    End Module

End Namespace
