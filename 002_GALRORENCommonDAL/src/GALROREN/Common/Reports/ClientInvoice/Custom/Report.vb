' Builds a printable client invoice or client statement from three cached data sets: the
' configuration row, the single client invoice row and that invoice's summary lines. The
' constructor loads and checks all three, throwing CacheItemException when a load fails. It also
' uses the ISINVOICE flag to fix the title and document file name. GenerateReport must run after
' construction, because it creates the `_report` field that every private section builder writes
' into. It then adds the header and footer, the details list, the line grid and the footer text,
' in that order.
Imports GALROREN.Common.DAL
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports System.Drawing
Imports RalnoRo.Reporting

Namespace Global.GALROREN.Common.Reports.ClientInvoice.Custom
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Properties "

        ''' <summary>
        ''' Nothing until GenerateReport assigns it, so the private section builders fail if called
        ''' before that.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _clientInvoiceID As Integer
        ''' <summary>
        ''' True selects invoice wording, dates and footers; False selects statement wording and the
        ''' statement version number.
        ''' </summary>
        Private ReadOnly _IsInvoice As Boolean

        Private ReadOnly _configCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _clientInvoiceCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _clientInvoiceSummaryLine_FullList As DAL.Framework.CacheItem

#End Region

#Region " Getters & Setters "
        ''' <summary>
        ''' Set through its backing field `_DocumentFileName` in the constructor, so it is available
        ''' before GenerateReport runs.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName
#End Region


#Region " Constructor & Destructor "

        Public Sub New(clientInvoiceID As Integer)

            Me._clientInvoiceID = clientInvoiceID

            _configCacheItem = APSV.DataLayer.Config.Get
            ' Config and the invoice must each return exactly one row, because later code reads
            ' `Rows(0)` of both without further checks.
            If Not _configCacheItem.Success Then Throw New Structures.CacheItemException(_configCacheItem)
            If Not _configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_configCacheItem, True)

            _clientInvoiceCacheItem = APSV.DataLayer.ClientInvoice.Get(clientInvoiceID)
            If Not _clientInvoiceCacheItem.Success Then Throw New Structures.CacheItemException(_clientInvoiceCacheItem)
            If Not _clientInvoiceCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_clientInvoiceCacheItem, True)

            _clientInvoiceSummaryLine_FullList = APSV.DataLayer.ClientInvoiceSummaryLine_FullList.Get(_clientInvoiceID)
            ' Only success is checked here, so the line list may hold any number of rows,
            ' including none.
            If Not _clientInvoiceSummaryLine_FullList.Success Then Throw New Structures.CacheItemException(_clientInvoiceSummaryLine_FullList)

            ' `Field(Of Boolean)` throws if ISINVOICE is DBNull, so the invoice row must carry a
            ' value.
            _IsInvoice = _clientInvoiceCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientInvoice.Fields.ISINVOICE)
            _reportTitle = $"{If(Not _IsInvoice, "Client Statement", "Client Invoice")}"
            ' Example: reference INV100 as a statement with version 3 gives "Client Statement
            ' INV100 - Version 3", while as an invoice it gives "Client Invoice INV100". A null
            ' version yields a name ending in "- Version ".
            _DocumentFileName = $"{_reportTitle} {_clientInvoiceCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.INVOICEREF)}{If(Not _IsInvoice, $" - Version {_clientInvoiceCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ClientInvoice.Fields.STATEMENTVERSIONNO)}", "")}"

        End Sub


#End Region

#Region " Functions & Subs "

        Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport

            ' The report is bound to the invoice table, and sections appear in the order they are
            ' added below.
            _report = New Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, Me._clientInvoiceCacheItem.Data)

            Me.HeaderFooterSection()
            Me.DetailsSection()
            Me.ClientInvoiceSummaryLineGrid()

            ' A statement gets only the configured statement footer. An invoice gets its own
            ' footer text first, then the configured invoice footer.
            If Not _IsInvoice Then
                _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.STATEMENTFOOTERTEXT))
            Else
                _report.AddTextSection(_clientInvoiceCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEFOOTERTEXT))
                _report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.INVOICEFOOTERTEXT))
            End If

            Return _report

        End Function

        Private Sub HeaderFooterSection()

            ' The header carries the title chosen in the constructor, so it reads Invoice or
            ' Statement to match the file name.
            _report.AddHeaderSection(CustomCommon.InvoiceHeader(_reportTitle))
            _report.AddFooterSection(Common.GenericFooter)

        End Sub

        Private Sub DetailsSection()

            ' A list section over the invoice table holding two 150-wide columns, filled top to
            ' bottom in the order of the AddItem calls.
            Dim sectionDetails = New RalnoRo.Reporting.Sections.ListSection(_report.PageType, _clientInvoiceCacheItem.Data, dataRow:=Nothing)

            Dim leftcolumn = sectionDetails.NewColumn(150)

            leftcolumn.AddItem("Client:", DAL.Silos.ClientInvoice.Fields.CLIENTNAME)
            leftcolumn.AddItem("Address:", DAL.Silos.ClientInvoice.Fields.FULLADDRESS)
            ' An empty caption with empty static text serves as a blank spacer row between groups.
            leftcolumn.AddItem("", staticText:="")

            ' The statement date and period appear only when ISNOTMANUAL is true. FROMDATE and
            ' TODATE are read as non-nullable Date, so either being null throws here.
            If _clientInvoiceCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientInvoice.Fields.ISNOTMANUAL) Then
                leftcolumn.AddItem("Statement Date:", DAL.Silos.ClientInvoice.Fields.STATEMENTDATE, format:="{0:dd/MM/yyyy}")
                leftcolumn.AddItem("Statement Period :", staticText:=$"{_clientInvoiceCacheItem.Data.Rows(0).Field(Of Date)(DAL.Silos.ClientInvoice.Fields.FROMDATE):dd/MM/yyyy} to {_clientInvoiceCacheItem.Data.Rows(0).Field(Of Date)(DAL.Silos.ClientInvoice.Fields.TODATE):dd/MM/yyyy}")
                leftcolumn.AddItem("", staticText:="")
            End If

            ' The caption switches with `_IsInvoice`, while the value is always INVOICEREF.
            leftcolumn.AddItem(caption:=$"{If(Not _IsInvoice, "Statement Number", "Invoice Number")}", field:=DAL.Silos.ClientInvoice.Fields.INVOICEREF)
            If Not _IsInvoice Then
                leftcolumn.AddItem(caption:="Version Number:", field:=DAL.Silos.ClientInvoice.Fields.STATEMENTVERSIONNO)
            End If

            ' Invoice-only details. The due date and client PO reference are not shown for
            ' statements.
            If _IsInvoice Then
                leftcolumn.AddItem("Invoice Date:", DAL.Silos.ClientInvoice.Fields.INVOICEDATE, format:="{0:dd/MM/yyyy}")
                leftcolumn.AddItem("Invoice Due Date:", DAL.Silos.ClientInvoice.Fields.INVOICEDUEDATE, format:="{0:dd/MM/yyyy}")
                leftcolumn.AddItem("Client PO Reference:", DAL.Silos.ClientInvoice.Fields.CLIENTPOREF)
                leftcolumn.AddItem("", staticText:="")
            End If

            ' Totals appear for both statements and invoices with "Invoice" captions. `{0:c2}`
            ' formats currency with two decimals in the current culture.
            leftcolumn.AddItem("Invoice Total Exc VAT:", DAL.Silos.ClientInvoice.Fields.TOTALPRICEEXCVAT, format:="{0:c2}")
            leftcolumn.AddItem("Invoice Total VAT:", DAL.Silos.ClientInvoice.Fields.TOTALPRICEVAT, format:="{0:c2}")
            leftcolumn.AddItem("Invoice Total Inc VAT:", DAL.Silos.ClientInvoice.Fields.TOTALPRICEINCVAT, format:="{0:c2}")

            Dim rightcolumn = sectionDetails.NewColumn(150)

            rightcolumn.AddItem("Invoice Type", DAL.Silos.ClientInvoice.Fields.INVOICETYPENAME)
            rightcolumn.AddItem("Invoicing Requirement", DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEGROUPTYPENAME)
            rightcolumn.AddItem("Frequency", DAL.Silos.ClientInvoice.Fields.INVOICEFREQUENCYNAME)
            rightcolumn.AddItem("Consignment Order No", DAL.Silos.ClientInvoice.Fields.SALESORDERNO)
            rightcolumn.AddItem("Consignment Invoice Group", DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEGROUPNAME)

            _report.AddSection(sectionDetails)

        End Sub

        Private Sub ClientInvoiceSummaryLineGrid()

            ' The grid is bound to the summary line list rather than the invoice row, and uses
            ' horizontal-line borders.
            Dim grdSection = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _clientInvoiceSummaryLine_FullList.Data, RalnoRo.Reporting.Constants.AbstractBorderType.HorizontalLines)

            grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.INVOICELINENO, caption:="Line", width:=40)
            grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.INVOICELINETYPENAME, caption:="Type", width:=120)
            ' No width is given here, so the description column's width is left to GridSection.
            grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.DESCRIPTION, caption:=$"Asset Type/{vbNewLine}Description")
            grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.ITEMQTY, caption:="Qty", width:=60, format:="{0:###,0.##}")
            ' The Item Price column is added only when the invoice has a debit or credit line;
            ' otherwise the grid omits it.
            If _clientInvoiceCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientInvoice.Fields.HASCLIENTINVOICEDEBITLINE) OrElse _clientInvoiceCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientInvoice.Fields.HASCLIENTINVOICECREDITLINE) Then
                grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.ITEMPRICE, caption:="Item Price", width:=60, format:="{0:c2}")
            End If
            ' The summary type Sum adds a total row under this column, summing the exc-VAT line
            ' totals.
            grdSection.AddColumn(field:=ClientInvoiceSummaryLine_FullList.Fields.TOTALPRICEEXCVAT, caption:=$"Total{vbNewLine}Exc VAT", columnSummaryType:=RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, width:=80, format:="{0:c2}")
            _report.AddSection(grdSection)

        End Sub

#End Region

    End Class
End Namespace
