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

        ''' <summary>
        ''' Holds the rows that the report constructor and the grid both read, so the grid columns
        ''' and the report's no-data check work on the same table.
        ''' </summary>
        Private ReadOnly _data As DataTable
        ''' <summary>
        ''' Applied to the grid section only; the text section and the header keep their own
        ''' borders.
        ''' </summary>
        Private ReadOnly _borders As AbstractBorderType

        ''' <summary>
        ''' The save test expects this to be written as "Stock ListReport.pdf", so changing this
        ''' name means changing that expected path too.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Stock  List/Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' Borders default to All; the totals test passes None to check that the Sum line still
        ''' renders without grid lines.
        ''' </summary>
        Public Sub New(data As DataTable, Optional borders As AbstractBorderType = AbstractBorderType.All)
            _data = data
            _borders = borders
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            Dim report = New RalnoRoReport(PageTypes.A4_Portrait, _data)
            report.AddHeaderSection(New HeaderProperties With {.TitleText = "Stock List", .TitleFontSize = 13, .SubTitleText = "Main warehouse", .SubTitleFontSize = 10})
            ' A fixed run time keeps the footer's "Run date:" text the same on every run, which
            ' the first test asserts word for word.
            report.AddFooterSection(New FooterProperties With {.RunDateTime = New DateTime(2024, 3, 5, 14, 30, 0)})
            report.AddTextSection("Items held at the close of business", isBold:=True)
            ' The grid takes the report's page type so its column widths fit the same page, and
            ' font size 8 keeps the rows small.
            Dim grid As New GridSection(report.PageType, _data, _borders, fontSize:=8)
            grid.AddColumn("ITEMNAME", ColumnType.TextColumn, caption:="Item", width:=300)
            ' The Sum summary gives the grid its "Total:" line, and the "{0:n0}" format groups
            ' digits by the current culture; the tests therefore build their expected numbers with
            ' ToString("n0") rather than writing literals.
            grid.AddColumn("QUANTITY", ColumnType.TextColumn, ColumnSummaryType.Sum, caption:="Quantity", format:="{0:n0}")
            report.AddSection(grid)
            Return report
        End Function
    End Class

    ''' <summary>
    ''' Each argument is one row, with values in column order: item name, then quantity. Calling
    ''' with no arguments gives a table with both columns and no rows, which the no-data test relies
    ''' on.
    ''' </summary>
    Private Shared Function StockTable(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable
        table.Columns.Add("ITEMNAME", GetType(String))
        table.Columns.Add("QUANTITY", GetType(Integer))
        For Each r In rows
            ' Rows.Add with an object array fills the columns by position, so a non-integer
            ' quantity would fail here.
            table.Rows.Add(r)
        Next
        Return table
    End Function

    ''' <summary>Every text shown on each page, one string per page.</summary>
    Private Shared Function PdfPageTexts(pdf As Byte()) As List(Of String)
        ' One joined string per page. The tests use Contains on it, so a caption split across
        ' several show-text operations would not be found.
        Dim pages As New List(Of String)
        ' Import mode is enough to read page content streams.
        Using document = PdfReader.Open(New IO.MemoryStream(pdf), PdfDocumentOpenMode.Import)
            For Each page As PdfSharp.Pdf.PdfPage In document.Pages
                Dim texts As New List(Of String)
                CollectStrings(ContentReader.ReadContent(page), texts)
                pages.Add(String.Join(vbLf, texts))
            Next
        End Using
        Return pages
    End Function

    ''' <summary>The first page's height and its content operators, in points.</summary>
    Private Shared Function FirstPageOperators(pdf As Byte()) As (Height As Double, Operators As List(Of COperator))
        ' Only top-level operators are kept; operands nested inside them stay reachable through
        ' each operator's Operands.
        Using document = PdfReader.Open(New IO.MemoryStream(pdf), PdfDocumentOpenMode.Import)
            Dim page = document.Pages(0)
            ' The height and operator list are taken before End Using disposes the document.
            Return (page.Height.Point, ContentReader.ReadContent(page).OfType(Of COperator)().ToList())
        End Using
    End Function

    ''' <summary>
    ''' Coordinates may be stored as real or integer operands; any other operand type makes this
    ''' cast throw.
    ''' </summary>
    Private Shared Function Number(operand As CObject) As Double
        Return If(TypeOf operand Is CReal, CType(operand, CReal).Value, CType(operand, CInteger).Value)
    End Function

    ''' <summary>Each text shown on the first page with the distance of its baseline from the page top, in points.</summary>
    Private Shared Function PdfTextTops(pdf As Byte()) As Dictionary(Of String, Double)
        ' Later occurrences of the same string overwrite earlier ones, so each text maps to its
        ' last baseline.
        Dim tops As New Dictionary(Of String, Double)
        Dim page = FirstPageOperators(pdf)
        ' Baseline offset from the page bottom, built up from the relative Td moves of the current
        ' text object.
        Dim y As Double = 0
        For Each op In page.Operators
            Select Case op.OpCode.Name
                ' Each BT starts a new text object at the origin, so the running offset resets.
                Case "BT" : y = 0
                ' Only Td moves are summed; text placed by Tm, TD or T* is not measured. Example:
                ' BT, then Td 40 800, then Td 0 -12 gives y = 788.
                Case "Td" : y += Number(op.Operands(1))
                ' Turning the bottom-based baseline into a distance from the top: on an 842 pt
                ' page, y = 788 gives 54.
                Case "Tj" : tops(CType(op.Operands(0), CString).Value) = page.Height - y
            End Select
        Next
        Return tops
    End Function

    ''' <summary>Top (from the page top) and height, in points, of each rectangle drawn on the first page.</summary>
    Private Shared Function PdfRectangleTops(pdf As Byte()) As List(Of KeyValuePair(Of Double, Double))
        ' A "re" operator's operands are x, y, width and height, with y measured from the page
        ' bottom.
        Dim page = FirstPageOperators(pdf)
        ' Top is height − y − h; for example 842 − 700 − 2.25 = 139.75. Each pair holds the top as
        ' its key and the rectangle height as its value.
        Return page.Operators.Where(Function(o) o.OpCode.Name = "re").
            Select(Function(op) New KeyValuePair(Of Double, Double)(page.Height - Number(op.Operands(1)) - Number(op.Operands(3)), Number(op.Operands(3)))).ToList()
    End Function

    ''' <summary>How many straight lines (border sides) the first page draws.</summary>
    Private Shared Function PdfLineCount(pdf As Byte()) As Integer
        ' Counts "l" (line-to) operators, one per straight border side drawn.
        Return FirstPageOperators(pdf).Operators.Where(Function(op) op.OpCode.Name = "l").Count
    End Function

    ''' <summary>
    ''' Strings can sit as operands of operators such as Tj, or inside arrays such as TJ's. The
    ''' method therefore recurses into both operator operands and nested sequences.
    ''' </summary>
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
        ' The grid total should come to 1200 + 34 + 5 = 1239.
        Dim data = StockTable({"Gas meter G4", 1200}, {"Electricity meter E7", 34}, {"Water meter W1", 5})

        Dim pdf = New ReportHelper(New StockListReport(data)).RenderAsPDF()

        ' Every PDF file starts with these four bytes.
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

        ' 120 rows are meant to overflow one page; the first assertion below checks that they do.
        Dim pages = PdfPageTexts(New ReportHelper(New StockListReport(StockTable(rows))).RenderAsPDF())

        Assert.True(pages.Count > 1)
        ' The column caption must be repeated on every page, not just the first.
        Assert.All(pages, Sub(p) Assert.Contains("Quantity", p))
        Assert.Contains("Asset 001", pages.First())
        Assert.Contains("Asset 120", pages.Last())
        ' The footer's page total equals the real page count on the last page.
        Assert.Contains($"Page {pages.Count} of {pages.Count}", pages.Last())
    End Sub

    <Fact>
    Public Sub Report_over_an_empty_table_says_there_is_no_data()
        Dim text = String.Join(vbLf, PdfPageTexts(New ReportHelper(New StockListReport(StockTable())).RenderAsPDF()))

        Assert.Contains("There is no data to display on this report", text)
        ' With no rows, the grid and its column captions are not drawn at all.
        Assert.DoesNotContain("Quantity", text)
    End Sub

    <Fact>
    Public Sub SaveAsPDF_writes_the_report_under_its_safe_document_name()
        ' A fresh folder per run, removed in Finally even when an assertion fails.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(folder)
        Try
            Dim helper = New ReportHelper(New StockListReport(StockTable({"Gas meter G4", 1})))

            ' SaveAsPDF reports failure by returning False with ErrorMessage, which is shown as
            ' the assertion message.
            Assert.True(helper.SaveAsPDF(fileFolder:=folder), helper.ErrorMessage)

            ' The expected name drops the slash from DocumentFileName and collapses its double
            ' space, then adds ".pdf".
            Dim file = IO.Path.Combine(folder, "Stock ListReport.pdf")
            Assert.True(IO.File.Exists(file))
            Assert.Contains("Gas meter G4", String.Join(vbLf, PdfPageTexts(IO.File.ReadAllBytes(file))))
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Totals_show_under_a_grid_without_borders()
        ' Without borders the total should still show: 1200 + 5 = 1205.
        Dim data = StockTable({"Gas meter G4", 1200}, {"Water meter W1", 5})

        Dim text = String.Join(vbLf, PdfPageTexts(New ReportHelper(New StockListReport(data, AbstractBorderType.None)).RenderAsPDF()))

        Assert.Contains("Total:", text)
        Assert.Contains(1205.ToString("n0"), text)
    End Sub

    <Fact>
    Public Sub Outer_and_horizontal_text_section_is_drawn_with_its_outline()
        Dim pdf = New ReportHelper(New ReportsTests.BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Portrait)
                report.AddTextSection("Boxed note", borders:=AbstractBorderType.OuterAndHorizontal)
                Return report
            End Function)).RenderAsPDF()

        ' With a single section, the outer outline gives exactly four sides; any extra horizontal
        ' line would push the count above four.
        Assert.Equal(4, PdfLineCount(pdf))
    End Sub

    <Fact>
    Public Sub Subtitle_line_break_starts_a_new_line()
        Dim pdf = New ReportHelper(New ReportsTests.BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Portrait)
                report.AddHeaderSection(New HeaderProperties With {.TitleText = "Stock List", .SubTitleText = "Main warehouse" & vbCrLf & "Bay 4"})
                Return report
            End Function)).RenderAsPDF()

        Dim tops = PdfTextTops(pdf)
        ' On failure, the message lists every text found, to show how the subtitle was split.
        Assert.True(tops.ContainsKey("Bay 4"), String.Join(" | ", tops.Keys))
        ' Tops grow downwards, so a larger value means the second subtitle line sits below the
        ' first.
        Assert.True(tops("Bay 4") > tops("Main warehouse"))
    End Sub

    <Fact>
    Public Sub Header_with_side_texts_draws_its_separator_below_the_subtitle()
        Dim pdf = New ReportHelper(New ReportsTests.BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Portrait)
                report.AddHeaderSection(New HeaderProperties With {.TitleText = "Stock List", .SubTitleText = "Main warehouse",
                                        .LeftText = "1 High Street", .LeftColumnWidth = 250, .RightText = "01234 567890"})
                Return report
            End Function)).RenderAsPDF()

        ' The separator is the 3 px (2.25 pt) high bar across the header.
        Dim separatorTop = PdfRectangleTops(pdf).Single(Function(r) Math.Abs(r.Value - 2.25) < 0.01).Key
        ' The bar's top lies lower on the page than the subtitle's baseline.
        Assert.True(separatorTop > PdfTextTops(pdf)("Main warehouse"))
    End Sub

    <Fact>
    Public Sub Wrapped_flow_text_keeps_its_second_line_above_the_next_row()
        Dim pdf = New ReportHelper(New ReportsTests.BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Portrait)
                Dim flow As New FlowTextSection(report.PageType)
                ' Width 120 forces this text to wrap, so its words come out as several separately
                ' placed strings.
                flow.AddItem("Delivered to the north loading bay", width:=120)
                ' An empty item fills the second slot, so "Next row" starts the next row of the
                ' flow.
                flow.AddItem("")
                flow.AddItem("Next row")
                report.AddSection(flow)
                Return report
            End Function)).RenderAsPDF()

        Dim tops = PdfTextTops(pdf)
        ' Each wrapped fragment is a substring of the full text; the largest top is its lowest
        ' line.
        Dim lowestWrapped = tops.Where(Function(t) "Delivered to the north loading bay".Contains(t.Key)).Max(Function(t) t.Value)
        ' Requires at least 8 pt between the last wrapped line and the next row's baseline, so the
        ' lines do not overlap; the message lists every text with its top.
        Assert.True(tops("Next row") - lowestWrapped >= 8, String.Join(" | ", tops.Select(Function(t) $"{t.Key}@{t.Value}")))
    End Sub

End Class
