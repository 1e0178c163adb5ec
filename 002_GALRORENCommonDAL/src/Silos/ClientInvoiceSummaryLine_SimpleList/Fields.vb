Namespace Silos.ClientInvoiceSummaryLine_SimpleList
    ''' <summary>
    ''' Column names of the ClientInvoiceSummaryLine_SimpleList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public CLIENTINVOICESUMMARYLINEID As String = "CLIENTINVOICESUMMARYLINEID"
        Public CLIENTINVOICESUMMARYLINETEXT As String = "CLIENTINVOICESUMMARYLINETEXT"
    End Module
End Namespace
