' Column names of the full-list result set, kept as strings. ApplyLinq in this silo reads CLIENTID
' through this module, so that value must match the column the query returns.
Namespace Silos.ClientPriceReview_FullList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPRICEREVIEWSTATUSNAME As String = "CLIENTPRICEREVIEWSTATUSNAME"
    Public FILTERCLIENTPRICEREVIEWSTATUSID As String = "FILTERCLIENTPRICEREVIEWSTATUSID"
    Public LASTPRICEREVIEWDATE As String = "LASTPRICEREVIEWDATE"
    Public NEXTPRICEREVIEWDUEDATE As String = "NEXTPRICEREVIEWDUEDATE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CLIENTINVOICELINETYPECOUNT As String = "CLIENTINVOICELINETYPECOUNT"
    Public CLIENTPRICECOUNT As String = "CLIENTPRICECOUNT"
End Module
End Namespace
