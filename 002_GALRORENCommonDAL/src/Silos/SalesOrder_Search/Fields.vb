' Names the columns of the sales-order search result table, so code that reads rows shares one
' spelling. CacheItem's in-memory filter reads the two ID columns and the four flag columns
' through these names.
Namespace Silos.SalesOrder_Search

Public Module Fields

    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERSTATUSNAME As String = "SALESORDERSTATUSNAME"
    Public SALESORDERFULLNAME As String = "SALESORDERFULLNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    ''' <summary>
    ''' That filter reads these four flag columns as Boolean, so their values must be non-null in
    ''' any row filtered on them.
    ''' </summary>
    Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
    Public ISINCOMING As String = "ISINCOMING"
    Public ISSEPARATE As String = "ISSEPARATE"
    Public ISNOTFULLYINVOICED As String = "ISNOTFULLYINVOICED"

End Module
End Namespace
