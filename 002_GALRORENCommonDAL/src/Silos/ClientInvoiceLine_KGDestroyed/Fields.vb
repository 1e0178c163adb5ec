Namespace Silos.ClientInvoiceLine_KGDestroyed


    ''' <summary>
    ''' Column names for reading MasterData returned by usp_GetClientInvoiceLine_KGDestroyed.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each string equals its member's name and must match the result-set column exactly, so a
        ''' column renamed in the procedure needs the matching value here changed too.
        ''' </summary>
        Public CERTIFICATENOTEXT As String = "CERTIFICATENOTEXT"
        Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ITEMQTY As String = "ITEMQTY"
        Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
        Public PROCESSEDDATE As String = "PROCESSEDDATE"
        Public CLIENTPRICE As String = "CLIENTPRICE"
    End Module

End Namespace
