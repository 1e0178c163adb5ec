Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects
Imports PdfSharp.Pdf.IO
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports Xunit

''' <summary>
''' 001 RalnoRo.Reporting: a report built the way 002's reports build one (IReport with a header,
''' a text section and a grid over a DataTable) rendered through ReportHelper to a PDF.
''' </summary>
Public Class ReportingTests

    ''' <summary>A stock list report, written as 002's GALROREN.Common.Reports classes are.</summary>
    Private Class StockListReport
        Implements IReport

        Private ReadOnly _data As DataTable

        Public ReadOnly Property DocumentFileName As String = "Stock  List/Report" Implements IReport.DocumentFileName

        Public Sub New(data As DataTable)
            _data = data
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            Dim report = New RalnoRoReport(PageTypes.A4_Portrait, _data)
            report.AddHeaderSection(New HeaderProperties With {.TitleText = "Stock List", .TitleFontSize = 13, .SubTitleText = "Main warehouse", .SubTitleFontSize = 10})
            report.AddFooterSection(New FooterProperties With {.RunDateTime = New DateTime(2024, 3, 5, 14, 30, 0)})
            report.AddTextSection("Items held at the close of business", isBold:=True)
            Dim grid As New GridSection(report.PageType, _data, AbstractBorderType.All, fontSize:=8)
            grid.AddColumn("ITEMNAME", ColumnType.TextColumn, caption:="Item", width:=300)
            grid.AddColumn("QUANTITY", ColumnType.TextColumn, ColumnSummaryType.Sum, caption:="Quantity", format:="{0:n0}")
            report.AddSection(grid)
            Return report
        End Function
    End Class

    Private Shared Function StockTable(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable
        table.Columns.Add("ITEMNAME", GetType(String))
        table.Columns.Add("QUANTITY", GetType(Integer))
        For Each r In rows
            table.Rows.Add(r)
        Next
        Return table
    End Function

    ''' <summary>Every text shown on each page, one string per page.</summary>
    Private Shared Function PdfPageTexts(pdf As Byte()) As List(Of String)
        Dim pages As New List(Of String)
        Using document = PdfReader.Open(New IO.MemoryStream(pdf), PdfDocumentOpenMode.Import)
            For Each page As PdfSharp.Pdf.PdfPage In document.Pages
                Dim texts As New List(Of String)
                CollectStrings(ContentReader.ReadContent(page), texts)
                pages.Add(String.Join(vbLf, texts))
            Next
        End Using
        Return pages
    End Function

    Private Shared Sub CollectStrings(sequence As CSequence, texts As List(Of String))
        For Each item In sequence
            If TypeOf item Is CString Then
                texts.Add(CType(item, CString).Value)
            ElseIf TypeOf item Is COperator Then
                CollectStrings(CType(item, COperator).Operands, texts)
            ElseIf TypeOf item Is CSequence Then
                CollectStrings(CType(item, CSequence), texts)
            End If
        Next
    End Sub

    <Fact>
    Public Sub Report_with_header_text_and_grid_renders_its_data_to_a_pdf()
        Dim data = StockTable({"Gas meter G4", 1200}, {"Electricity meter E7", 34}, {"Water meter W1", 5})

        Dim pdf = New ReportHelper(New StockListReport(data)).RenderAsPDF()

        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(pdf, 0, 4))
        Dim text = String.Join(vbLf, PdfPageTexts(pdf))
        Assert.Contains("Stock List", text)
        Assert.Contains("Main warehouse", text)
        Assert.Contains("Items held at the close of business", text)
        Assert.Contains("Item", text)
        Assert.Contains("Quantity", text)
        Assert.Contains("Gas meter G4", text)
        Assert.Contains("Electricity meter E7", text)
        Assert.Contains("Water meter W1", text)
        Assert.Contains(1200.ToString("n0"), text)
        ' The Sum column gives the grid a total line: "Total:" and 1200 + 34 + 5.
        Assert.Contains("Total:", text)
        Assert.Contains(1239.ToString("n0"), text)
        Assert.Contains("Run date: 05/03/2024 14:30", text)
        Assert.Contains("Page 1 of 1", text)
    End Sub

    <Fact>
    Public Sub Long_grid_runs_over_pages_repeating_its_column_header()
        Dim rows = Enumerable.Range(1, 120).Select(Function(i) New Object() {"Asset " & i.ToString("000"), i}).ToArray()

        Dim pages = PdfPageTexts(New ReportHelper(New StockListReport(StockTable(rows))).RenderAsPDF())

        Assert.True(pages.Count > 1)
        Assert.All(pages, Sub(p) Assert.Contains("Quantity", p))
        Assert.Contains("Asset 001", pages.First())
        Assert.Contains("Asset 120", pages.Last())
        Assert.Contains($"Page {pages.Count} of {pages.Count}", pages.Last())
    End Sub

    <Fact>
    Public Sub Report_over_an_empty_table_says_there_is_no_data()
        Dim text = String.Join(vbLf, PdfPageTexts(New ReportHelper(New StockListReport(StockTable())).RenderAsPDF()))

        Assert.Contains("There is no data to display on this report", text)
        Assert.DoesNotContain("Quantity", text)
    End Sub

    <Fact>
    Public Sub SaveAsPDF_writes_the_report_under_its_safe_document_name()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(folder)
        Try
            Dim helper = New ReportHelper(New StockListReport(StockTable({"Gas meter G4", 1})))

            Assert.True(helper.SaveAsPDF(fileFolder:=folder), helper.ErrorMessage)

            Dim file = IO.Path.Combine(folder, "Stock ListReport.pdf")
            Assert.True(IO.File.Exists(file))
            Assert.Contains("Gas meter G4", String.Join(vbLf, PdfPageTexts(IO.File.ReadAllBytes(file))))
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
