Namespace Silos.StockLocation_DeliveryPalletLabel

    ''' <summary>
    ''' Column names in the label result set, used as DataRow field names.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each value repeats its member name exactly, so the string used to index a DataRow is the
        ''' column name itself.
        ''' </summary>
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public SALESORDERNO As String = "SALESORDERNO"
        ''' <summary>
        ''' SALESORDERNO and SALESORDERNOTEXT name two separate columns, each read under its own
        ''' key.
        ''' </summary>
        Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        ''' <summary>
        ''' STOCKLOCATIONNAME and STOCKLOCATIONNOTEXT are likewise two distinct columns.
        ''' </summary>
        Public STOCKLOCATIONNOTEXT As String = "STOCKLOCATIONNOTEXT"
        Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"
        ''' <summary>
        ''' CONSIGNMENTCLIENTNAME is a separate column from ORIGINATORCLIENTNAME.
        ''' </summary>
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    End Module

End Namespace
