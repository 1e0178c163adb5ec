Namespace Silos.ClientPriceItem_FuturePriceCount
''' <summary>
''' Collection of field names common to Linq and SQL queries to avoid typo field name references
''' </summary>
''' <remarks>You can copy and paste output of usp_GenerateFieldsModule to regenerate</remarks>
Public Module Fields
    ''' <summary>
    ''' Column names as plain strings. Because these are Public fields rather than Const, any code
    ''' can reassign them.
    ''' </summary>
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"
    Public FROMDATE As String = "FROMDATE"
    Public FUTUREPRICEWITHDIFFERENTFROMDATECOUNT As String = "FUTUREPRICEWITHDIFFERENTFROMDATECOUNT"
    Public FUTUREPRICEWITHSAMEFROMDATECOUNT As String = "FUTUREPRICEWITHSAMEFROMDATECOUNT"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public NOFUTUREPRICECOUNT As String = "NOFUTUREPRICECOUNT"
    Public PRICECOUNT As String = "PRICECOUNT"
End Module
End Namespace
