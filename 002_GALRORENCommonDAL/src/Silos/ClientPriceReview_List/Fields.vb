' Result-set column names for the list silo. ApplyLinq compares the CLIENTID column against the
' requested client when it filters cached rows.
Namespace Silos.ClientPriceReview_List
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPRICEREVIEWID As String = "CLIENTPRICEREVIEWID"
    Public NEXTPRICEREVIEWDUEDATE As String = "NEXTPRICEREVIEWDUEDATE"
    Public PRICEREVIEWDATE As String = "PRICEREVIEWDATE"
    Public PRICEREVIEWCOMPLETEDTEXT As String = "PRICEREVIEWCOMPLETEDTEXT"
    Public SHORTNOTES As String = "SHORTNOTES"
End Module
End Namespace
