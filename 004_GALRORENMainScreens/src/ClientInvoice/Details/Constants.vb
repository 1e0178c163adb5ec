' Holds the string constants for the client invoice details namespace: tab names, grid names built
' from the tab names, and button keys whose values repeat their own constant names. The module has
' no access modifier, so it is Friend, and these Public constants are visible only inside this
' assembly. VB promotes module members to the enclosing namespace, so code in
' ClientInvoice.Details can write TAB_MAIN without naming Constants.
Namespace ClientInvoice.Details
    Module Constants
        ''' <summary>
        ''' TAB_MAIN holds "Main", the same value as TAB_MAIN in many other namespaces of this
        ''' assembly. Only the namespace tells them apart, so code that imports two of these
        ''' namespaces must qualify the name.
        ''' </summary>
        Public Const TAB_MAIN As String = "Main"

        Public Const TAB_CLIENTINVOICESUMMARYLINE As String = "ClientInvoiceSummaryLine"
        Public Const TAB_CLIENTINVOICEQUERY As String = "ClientInvoiceQuery"
        Public Const TAB_CLIENTINVOICEDEBITLINE As String = "ClientInvoiceDebitLine"
        Public Const TAB_CLIENTINVOICECREDITLINE As String = "ClientInvoiceCreditLine"
        Public Const TAB_CLIENTINVOICEFILE As String = "ClientInvoiceFile"
        Public Const TAB_CLIENTINVOICEEMAIL As String = "ClientInvoiceEmail"

        Public Const TAB_CLIENTINVOICENOMINALBREAKDOWN As String = "ClientInvoiceNominalBreakdown"

        Public Const TAB_CLIENTINVOICEJOURNAL As String = "ClientInvoiceJournal"

        Public Const TAB_AUDITTRAIL As String = "AuditTrail"

        ''' <summary>
        ''' Each grid value is its tab value with "Grid" appended. For example,
        ''' TAB_CLIENTINVOICEQUERY "ClientInvoiceQuery" becomes "ClientInvoiceQueryGrid". TAB_MAIN
        ''' and TAB_AUDITTRAIL have no grid here.
        ''' </summary>
        Public Const CLIENTINVOICESUMMARYLINEGRID As String = "ClientInvoiceSummaryLineGrid"
        Public Const CLIENTINVOICEQUERYGRID As String = "ClientInvoiceQueryGrid"
        Public Const CLIENTINVOICEDEBITLINEGRID As String = "ClientInvoiceDebitLineGrid"
        Public Const CLIENTINVOICECREDITLINEGRID As String = "ClientInvoiceCreditLineGrid"
        Public Const CLIENTINVOICEFILEGRID As String = "ClientInvoiceFileGrid"
        Public Const CLIENTINVOICEEMAILGRID As String = "ClientInvoiceEmailGrid"

        Public Const CLIENTINVOICENOMINALBREAKDOWNGRID As String = "ClientInvoiceNominalBreakdownGrid"


        Public Const CLIENTINVOICEJOURNALGRID As String = "ClientInvoiceJournalGrid"

        ''' <summary>
        ''' Button values are the upper-case constant name itself. REFRESHCLIENTINVOICELINEBUTTON
        ''' carries the same string as its namesake in ClientInvoiceLine_Summary.List.
        ''' </summary>
        Public Const REFRESHCLIENTINVOICELINEBUTTON As String = "REFRESHCLIENTINVOICELINEBUTTON"
        Public Const CLIENTINVOICE_CONFIRMEDBUTTON As String = "CLIENTINVOICE_CONFIRMEDBUTTON"
        Public Const EDITCLIENTINVOICE_STATEMENTAPPROVEDBUTTON As String = "EDITCLIENTINVOICE_STATEMENTAPPROVEDBUTTON"
        Public Const CLIENTINVOICE_CANCELBUTTON As String = "CLIENTINVOICE_CANCELBUTTON"

        ''' <summary>
        ''' The MAIN_ prefix is the TAB_MAIN value upper-cased with an underscore, which links these
        ''' keys to the main tab.
        ''' </summary>
        Public Const MAIN_EDITSALESORDERBUTTON As String = "MAIN_EDITSALESORDERBUTTON"
        Public Const MAIN_VIEWSALESORDERBUTTON As String = "MAIN_VIEWSALESORDERBUTTON"


        Public Const CLIENTINVOICESUMMARYLINE_EXPORTCLIENTINVOICESUMMARYLINEBUTTON As String = "CLIENTINVOICESUMMARYLINE_EXPORTCLIENTINVOICESUMMARYLINEBUTTON"

        ''' <summary>
        ''' The prefix here is the CLIENTINVOICESUMMARYLINEGRID value upper-cased with an
        ''' underscore. Grid-row buttons in the other grids follow the same rule.
        ''' </summary>
        Public Const CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON As String = "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON"
        Public Const CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINEBUTTON As String = "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTINVOICELINEBUTTON"
        Public Const CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTPRICEBUTTON As String = "CLIENTINVOICESUMMARYLINEGRID_VIEWCLIENTPRICEBUTTON"


        Public Const CLIENTINVOICEQUERY_ADDCLIENTINVOICEQUERYBUTTON As String = "CLIENTINVOICEQUERY_ADDCLIENTINVOICEQUERYBUTTON"

        ''' <summary>
        ''' Four grids here have a delete key, and their values differ only by the grid prefix.
        ''' Without that prefix, the query, debit-line, credit-line and file delete keys would
        ''' collide.
        ''' </summary>
        Public Const CLIENTINVOICEQUERYGRID_EDITFILESBUTTON As String = "CLIENTINVOICEQUERYGRID_EDITFILESBUTTON"
        Public Const CLIENTINVOICEQUERYGRID_EDITCLIENTINVOICEQUERYBUTTON As String = "CLIENTINVOICEQUERYGRID_EDITCLIENTINVOICEQUERYBUTTON"
        Public Const CLIENTINVOICEQUERYGRID_DELETEBUTTON As String = "CLIENTINVOICEQUERYGRID_DELETEBUTTON"


        Public Const CLIENTINVOICEDEBITLINE_ADDCLIENTINVOICEDEBITLINEBUTTON As String = "CLIENTINVOICEDEBITLINE_ADDCLIENTINVOICEDEBITLINEBUTTON"

        Public Const CLIENTINVOICEDEBITLINEGRID_EDITCLIENTINVOICEDEBITLINEBUTTON As String = "CLIENTINVOICEDEBITLINEGRID_EDITCLIENTINVOICEDEBITLINEBUTTON"
        Public Const CLIENTINVOICEDEBITLINEGRID_DELETEBUTTON As String = "CLIENTINVOICEDEBITLINEGRID_DELETEBUTTON"


        Public Const CLIENTINVOICECREDITLINE_ADDCLIENTINVOICECREDITLINEBUTTON As String = "CLIENTINVOICECREDITLINE_ADDCLIENTINVOICECREDITLINEBUTTON"

        Public Const CLIENTINVOICECREDITLINEGRID_EDITCLIENTINVOICECREDITLINEBUTTON As String = "CLIENTINVOICECREDITLINEGRID_EDITCLIENTINVOICECREDITLINEBUTTON"
        Public Const CLIENTINVOICECREDITLINEGRID_DELETEBUTTON As String = "CLIENTINVOICECREDITLINEGRID_DELETEBUTTON"


        Public Const CLIENTINVOICEFILEGRID_VIEWFILEBUTTON As String = "CLIENTINVOICEFILEGRID_VIEWFILEBUTTON"
        Public Const CLIENTINVOICEFILEGRID_DELETEBUTTON As String = "CLIENTINVOICEFILEGRID_DELETEBUTTON"

    End Module
End Namespace
